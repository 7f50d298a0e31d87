' Sends status text to a separate SlowStarterStatus process over XDMessaging. Initialize must run
' before SetStatus, because it creates the broadcaster and starts the status program if no process
' of that name is running.
Imports System.Diagnostics
Imports XDMessaging

Public Class clsStatus
    Private Shared m_Client As XDMessagingClient
    Private Shared m_Broadcaster As IXDBroadcaster

    Public Shared Sub Initialize()
        m_Client = New XDMessaging.XDMessagingClient
        m_Broadcaster = m_Client.Broadcasters.GetBroadcasterForMode(XDTransportMode.HighPerformanceUI)
        If Process.GetProcessesByName("SlowStarterStatus").Length = 0 Then
            System.Diagnostics.Process.Start(IO.Path.Combine(My.Application.Info.DirectoryPath, "SlowStarterStatus.exe"), "slowstarter")
        End If
        System.Threading.Thread.Sleep(1000) ' Ge app tid att starta

    End Sub

    Public Shared Sub SetStatus(Status As String)
        Try
            ' Messages go out on one fixed channel name, and a failed send is reported through
            ' clsError.
            m_Broadcaster.SendToChannel("SolmezaSlowStarter", Status)
            System.Threading.Thread.Sleep(1000) ' Låt statusmeddelandet visas ett tag
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

End Class
