' Shows exceptions in a modal winError dialog on the WPF UI thread. On that thread the error is
' also logged and the process ends after the dialog closes. Other threads only hand the dialog to
' the dispatcher.
Imports System.Windows
Imports System.Windows.Threading
Imports System.Threading

Public Class clsError

    Private Shared except As Exception
    Friend Shared Sub ShowError(ex As Exception)
        'Kolla om vi kör i UI-tråden 
        If Thread.CurrentThread Is Application.Current.Dispatcher.Thread Then
            clsLogger.Log(ex.Message + ex.StackTrace)
            DisplayError(ex)
            System.Environment.Exit(0) 'Forcera stopp
        Else
            Dim DE As New ErrorDelegate(AddressOf DisplayError)
            ' Invoke blocks the calling thread until the dialog is closed.
            Application.Current.Dispatcher.Invoke(DE, New Object() {ex})
        End If
    End Sub

    Friend Shared Sub ShowError(Message As String)
        Dim ex As New ApplicationException(vbLf + Message)
        ShowError(ex)
    End Sub

    Private Shared Sub DisplayError(ex As Exception)
        Dim winError As New winError(ex)
        winError.ShowDialog()
    End Sub

    Delegate Sub ErrorDelegate(ex As Exception)

End Class
