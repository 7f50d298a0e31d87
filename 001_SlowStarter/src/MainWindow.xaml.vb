' Main window that lists the stored commands and lets the user add, edit and remove them, test a
' run, and turn Windows autostart on or off through the current user's Run registry key. On load,
' the command store is read first. If clsCommon.NotHidden is true, the window shows the list and
' the autostart state. Otherwise it listens on an XDMessaging channel for Pause, Resume and Abort
' messages and starts a clsSlowRunner. Commands are saved when the window closes, and each action
' passes any exception to clsError.ShowError.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports Microsoft.Win32
Imports XDMessaging
Imports XDMessaging.Entities.Listeners

Public Class MainWindow

    Private m_Client As New XDMessagingClient

    Private WithEvents m_Listener As IXDListener

    Private Sub btnAdd_Click(sender As Object, e As RoutedEventArgs) Handles btnAdd.Click

        Try
            Dim AddForm As New winAdd
            AddForm.ShowDialog()
            ' The list is rebuilt only when the dialog reports a command through AddedCommand, so
            ' a dialog closed without adding keeps the current list.
            If AddForm.AddedCommand IsNot Nothing Then DisplayCommands()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Every ucCommandDisplay is recreated from clsCommands by index, and each one's Remove and
    ''' EditMe events are wired back to this window.
    ''' </summary>
    Private Sub DisplayCommands()

        Try

            ' Clearing first keeps entries from being duplicated, since each call adds every
            ' command again.
            lstCommands.Items.Clear()

            For n = 0 To clsCommands.Count - 1

                Dim Ucd As New ucCommandDisplay(clsCommands.GetCommand(n))

                AddHandler Ucd.Remove, AddressOf RemoveCommand
                AddHandler Ucd.EditMe, AddressOf EditCommand

                lstCommands.Items.Add(Ucd)

            Next n

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub EditCommand(CommandDisplay As ucCommandDisplay)

        Try
            ' Editing reuses winAdd with the existing command and EditMode set, and the list is
            ' refreshed whatever the dialog did.
            Dim EditForm As New winAdd(CommandDisplay.Command) With {.EditMode = True}
            EditForm.ShowDialog()
            DisplayCommands()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

        Try
            ' If Save throws, the error is shown and the window still closes, because e.Cancel is
            ' never set.
            clsCommands.Save()
            clsLogger.Log("SlowStarter closing.")
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            clsCommands.Load()
            If clsCommon.NotHidden Then
                DisplayCommands()
                'Check if this program is starting automatically
                Using rkApp As RegistryKey = _
                    Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
                    ' The autostart menu item is checked only when the Run key already holds a
                    ' value named after ProductName.
                    If rkApp.GetValueNames.Contains(My.Application.Info.ProductName) Then mnuAutoStart.IsChecked = True
                End Using
            Else
                ' Listen for control messages. XDMessaging has 3 modes, just change the TransportMode to use a different one.
                m_Listener = m_Client.Listeners.GetListenerForMode(XDTransportMode.Compatibility)
                ' Messages on this fixed channel reach m_Listener_MessageReceived through the
                ' WithEvents field's Handles clause.
                m_Listener.RegisterChannel("SolmezaSlowStarterControl")
                Dim SlowRunner As New clsSlowRunner
                SlowRunner.Start()
            End If


        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If Not clsCommon.NotHidden Then WindowState = WindowState.Minimized
    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
        Try
            Dim About As New winAbout
            About.ShowDialog()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuAutoStart_Click(sender As Object, e As RoutedEventArgs) Handles mnuAutoStart.Click
        Try

            Dim KeyName As String = My.Application.Info.ProductName
            ' For example, ProductName SlowStarter in C:\Apps gives C:\Apps\SlowStarter.exe, and
            ' checking the item stores C:\Apps\SlowStarter.exe Hidden.
            Dim KeyValue As String = String.Format("{0}\{1}.exe", My.Application.Info.DirectoryPath, KeyName)
            Using rkApp As RegistryKey = _
                Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
                If mnuAutoStart.IsChecked Then
                    KeyValue &= " Hidden"
                    rkApp.SetValue(KeyName, KeyValue)
                Else
                    ' The value is deleted only if present, because DeleteValue throws on a
                    ' missing name.
                    If rkApp.GetValueNames.Contains(KeyName) Then rkApp.DeleteValue(KeyName)
                End If
            End Using


        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As RoutedEventArgs) Handles mnuHelp.Click

        Try
            Dim HelpfilePath As String = My.Application.Info.DirectoryPath & "\SlowStarter.chm"
            ' The help file opens only if the .chm sits beside the executable; otherwise nothing
            ' happens.
            If File.Exists(HelpfilePath) Then Process.Start(HelpfilePath)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try


    End Sub

    Private Sub mnuTest_Click(sender As Object, e As RoutedEventArgs) Handles mnuTest.Click

        Try
            Dim SlowRunner As New clsSlowRunner
            ' A test starts a new clsSlowRunner right away, the same call the hidden startup path
            ' makes.
            SlowRunner.Start()

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Private Sub RemoveCommand(Cd As ucCommandDisplay)
        Try
            clsCommands.RemoveCommand(Cd.Command.Name)
            ' This display's Remove handler is detached before the list is rebuilt with new
            ' displays.
            RemoveHandler Cd.Remove, AddressOf RemoveCommand
            DisplayCommands()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuFolder_Click(sender As Object, e As RoutedEventArgs) Handles mnuFolder.Click
        Try
            Process.Start(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Solnovia Ixvaza\SlowStarter")
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub


    Private Sub m_Listener_MessageReceived(ByVal sender As Object, ByVal e As XDMessageEventArgs) Handles m_Listener.MessageReceived
        ' Texts are matched exactly and all others are ignored. Abort ends the process through
        ' Environment.Exit, which skips the Closing handler, so no Save runs.
        Select Case e.DataGram.Message
            Case "Pause"
                clsCommands.SetOnHold(True)
            Case "Resume"
                clsCommands.SetOnHold(False)
            Case "Abort"
                Environment.Exit(0)
        End Select
    End Sub
End Class
