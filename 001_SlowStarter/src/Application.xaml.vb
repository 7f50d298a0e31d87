' Allows only one running instance and sets the shared clsCommon.NotHidden flag from the command
' line, which later decides how the runner ends.
Imports System.Windows

Class Application

    Public Event NotHidden()

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup


        ' The count includes this process, so 1 means no other instance is running.
        If Process.GetProcessesByName("SlowStarter").Count = 1 Then

            Dim Args As New List(Of String)
            For i As Integer = 0 To e.Args.Count - 1
                Args.Add(e.Args(i).ToLower)
            Next

            clsLogger.Log("SlowStarter started")

            ' Only an argument equal to hidden after lowercasing, such as HIDDEN, counts; -hidden
            ' would not.
            If Args.Contains("hidden") Then
                clsCommon.NotHidden = False
            Else
                clsCommon.NotHidden = True
            End If
        Else
            MessageBox.Show("SlowStarter is already running!")
            Environment.Exit(0)
        End If

    End Sub

End Class
