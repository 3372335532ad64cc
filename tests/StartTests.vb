Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests
    <Fact>
    Public Sub CreateMainFormSetsTheDefaultMainForm()
        Dim host As ApplicationHost = KeyPasswordgetDays.CMSUSAGEPATTERNSCOPEMACHINEgetDescription()
        ApplicationHost.CreateMainForm(0, 0, Nothing, host)
        Dim mainForm As Object = GetType(WindowsFormsApplicationBase).GetProperty("MainForm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(host)
        Assert.IsType(Of MainForm)(mainForm)
        Assert.Same(KeyPasswordgetDays.fy().ga(), mainForm)
    End Sub
End Class
