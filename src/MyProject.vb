''' <summary>
''' The program's own My project object: the one ApplicationHost of the process.
''' </summary>
Friend Module MyProject
    Private ReadOnly instance As New ApplicationHost()

    Public Function Host() As ApplicationHost
        Return instance
    End Function
End Module
