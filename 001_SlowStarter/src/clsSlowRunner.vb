' Launches every stored command and blocks until each has reported its launch, then either shows a
' completion message or, when hidden, exits the process. A counter starts at the command count,
' and the CommandFinished handler lowers it; that handler may run on timer threads.
Imports System.Windows

Public Class clsSlowRunner

    Private CommandsToRun As Integer

    Public Sub Start()

        Try

            clsStatus.Initialize()

            CommandsToRun = clsCommands.Count

            For i = 0 To clsCommands.Count - 1

                Dim c As clsSlowCommand = clsCommands.GetCommand(i)
                ' Subscribed before Initiate because a zero-delay command raises CommandFinished
                ' inside Initiate.
                AddHandler c.CommandFinished, AddressOf CommandFinished

                clsLogger.Log($"Initiating wait {c.Delay} seconds for {c.Name}.")
                c.Initiate()

            Next

            ' Polls once a second on the calling thread until the counter reaches 0.
            While CommandsToRun > 0
                System.Threading.Thread.Sleep(1000)
            End While

            If clsCommon.NotHidden Then
                MessageBox.Show("Done!", "SlowStarter")
            Else
                clsStatus.SetStatus("Done")
                clsLogger.Log("SlowStarter (hidden) exiting.")
                Environment.Exit(0)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub CommandFinished(Command As clsSlowCommand)

        Try

            clsLogger.Log($"{Command.Name} was started.")
            CommandsToRun -= 1

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

End Class
