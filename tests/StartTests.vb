Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The assembly-level attribute above turns off parallel runs across test collections, so the tests
''' in this class never overlap those of the other test classes.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub CreateMainFormSetsTheDefaultMainForm()
        Dim host As ApplicationHost = MyProject.Host()
        ' MainForm is protected on WindowsFormsApplicationBase, so it is fetched through
        ' reflection on that base type and then read from host.
        Dim mainFormProperty As PropertyInfo = GetType(WindowsFormsApplicationBase).GetProperty("MainForm", BindingFlags.NonPublic Or BindingFlags.Instance)
        ApplicationHost.CreateMainForm(0, 0, Nothing, host)
        Dim mainForm As Object = mainFormProperty.GetValue(host)
        ' IsType demands exactly MainForm, not a derived type.
        Assert.IsType(Of MainForm)(mainForm)
        ' The default instance: a second call sets the same form, not a new one.
        ApplicationHost.CreateMainForm(0, 0, Nothing, host)
        Assert.Same(mainForm, mainFormProperty.GetValue(host))
    End Sub
End Class
