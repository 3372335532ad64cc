Imports System.Runtime.CompilerServices

''' <summary>
''' The program's own name for the My project object: the one ApplicationHost of the process and
''' the default form instances.
''' </summary>
Friend Module KeyPasswordgetDays
    Private ReadOnly host As New ApplicationHost()

    Public Function CMSUSAGEPATTERNSCOPEMACHINEgetDescription() As ApplicationHost
        Return host
    End Function

    Public Function fy() As My.MyProject.MyForms
        Return My.Forms
    End Function

    <Extension()>
    Public Function ga(ByVal forms As My.MyProject.MyForms) As MainForm
        Return forms.MainForm
    End Function
End Module
