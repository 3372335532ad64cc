' Holds one shared, synchronized settings instance and, in Windows Forms builds, saves it at
' application shutdown. The first read of Default registers the shutdown handler; later reads
' return the same instance.
Imports System.Configuration

Namespace My

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Public NotInheritable Class MySettings
        Inherits ApplicationSettingsBase

        ''' <summary>
        ''' Synchronized wraps the instance so that concurrent threads reading or writing settings
        ''' go through one lock.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            ' Settings are saved only when the application's save-on-exit option is enabled.
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub
#End If
#End Region

        Public Shared ReadOnly Property [Default]() As MySettings
            Get

#If _MyType = "WindowsForms" Then
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        ' The second check under the lock stops two threads that both passed the
                        ' first check from adding the handler twice.
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
    End Class
End Namespace
