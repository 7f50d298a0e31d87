' Displays one clsSlowCommand as a row with its name and delay, and shows its file and arguments
' as the name's tooltip. The edit and remove buttons only raise events carrying this control, and
' the owner handles them.
Imports System.Windows
Imports System.Windows.Controls

Public Class ucCommandDisplay
    Public Event Remove(CommandDisplay As ucCommandDisplay)
    Public Event EditMe(CommandDisplay As ucCommandDisplay)

    Public Command As clsSlowCommand ' Klassen för ett startkommando

    Public Sub New(Command As clsSlowCommand)
        InitializeComponent()

        Me.Command = Command
        txtName.Text = Command.Name
        txtDelay.Text = String.Format("{0} sec", Command.Delay)
        txtName.ToolTip = String.Format("{0} {1}", Command.File, Command.Arguments)
    End Sub

    Private Sub btnRemove_Click(sender As Object, e As RoutedEventArgs) Handles btnRemove.Click
        RaiseEvent Remove(Me)

    End Sub

    Private Sub btnEdit_Click(sender As Object, e As RoutedEventArgs) Handles btnEdit.Click
        RaiseEvent EditMe(Me)

    End Sub
End Class
