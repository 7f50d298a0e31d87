' Dialog that creates or edits a clsSlowCommand. The parameterless constructor starts blank with
' Normal style, while the other copies an existing command into the controls. Radio-button clicks
' keep m_WindowStyle in step, because OK reads that field rather than the buttons. OK validates
' the input, builds a new command, passes it to clsCommands.AddCommand and exposes it through
' AddedCommand. Cancel leaves AddedCommand as Nothing, so callers can tell the outcome. Choosing a
' file or leaving the file box fills an empty name from the file's version info.
Imports System.Windows
Imports Microsoft.Win32

Public Class winAdd

#Region "support routines"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.rbNormal.IsChecked = True 'default
    End Sub

    ''' <summary>
    ''' Also sets m_WindowStyle to match, because setting IsChecked from code raises no Click, so
    ''' the radio handlers would not update it; a style outside these three cases leaves the field
    ''' at its Normal initial value.
    ''' </summary>
    Public Sub New(ByVal Command As clsSlowCommand)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        txtName.Text = Command.Name
        txtFile.Text = Command.File
        txtArgs.Text = Command.Arguments
        txtDelay.Text = Command.Delay.ToString
        Select Case Command.winStyle
            Case ProcessWindowStyle.Maximized
                Me.rbMaximized.IsChecked = True
                m_WindowStyle = ProcessWindowStyle.Maximized

            Case ProcessWindowStyle.Normal
                Me.rbNormal.IsChecked = True
                m_WindowStyle = ProcessWindowStyle.Normal

            Case ProcessWindowStyle.Minimized
                Me.rbMinimized.IsChecked = True
                m_WindowStyle = ProcessWindowStyle.Minimized

        End Select

    End Sub

#End Region
#Region "public interface"

    ''' <summary>
    ''' Assigned only when OK passes validation, just before closing, so a caller can test it for
    ''' Nothing after ShowDialog returns.
    ''' </summary>
    Public AddedCommand As clsSlowCommand = Nothing

    Private m_EditMode As Boolean

    ''' <summary>
    ''' Setting true disables the name box so the name cannot change while editing, and retitles the
    ''' window; setting false re-enables it but leaves the title as it was.
    ''' </summary>
    Public Property EditMode() As Boolean
        Get
            Return m_EditMode
        End Get
        Set(value As Boolean)
            m_EditMode = value
            Me.txtName.IsEnabled = Not m_EditMode
            If m_EditMode Then Me.Title = "Edit command"
        End Set
    End Property

#End Region
#Region "user-interface routines"

    ''' <summary>
    ''' The style that gets saved; btnOK reads this field, not the radio buttons.
    ''' </summary>
    Private m_WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal

    Private Sub btnCancel_Click(ByVal sender As Object,
                                ByVal e As System.Windows.RoutedEventArgs) Handles btnCancel.Click

        'just close
        Me.Close()

    End Sub

    Private Sub btnFile_Click(ByVal sender As Object,
                              ByVal e As System.Windows.RoutedEventArgs) Handles btnFile.Click
        Try

            'set directory
            Dim dir As String = Nothing
            ' Open the browser in the current file's folder only when that file exists; otherwise
            ' the dialog uses its default location.
            If IO.File.Exists(txtFile.Text) Then dir = IO.Path.GetDirectoryName(txtFile.Text)

            Dim dlg As New OpenFileDialog
            If Not dir Is Nothing Then dlg.InitialDirectory = dir
            dlg.Filter = "Executables (*.exe)|*.exe"
            dlg.FilterIndex = 0

            ' ShowDialog returns a nullable Boolean, so comparing with True treats both False and
            ' Nothing as a cancel.
            If dlg.ShowDialog = True Then

                'return file with path
                txtFile.Text = dlg.FileName
                FillEmptyName() 'fill name from version info, if available

            End If

            dlg = Nothing

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object,
                            ByVal e As System.Windows.RoutedEventArgs) Handles btnOK.Click
        Try

            ' Collects every failure before reporting, so a blank name with delay "abc" shows
            ' "Name cannot be blank, Delay must be numeric" in one box.
            Dim errmsg As New List(Of String)

            'three simple validations
            If txtName.Text.Trim = String.Empty Then errmsg.Add("Name cannot be blank")
            If Not IO.File.Exists(txtFile.Text) Then errmsg.Add("File does not exist")
            If Not IsNumeric(txtDelay.Text) Then
                errmsg.Add("Delay must be numeric")
            ElseIf Val(txtDelay.Text) < 0 Then
                errmsg.Add("Delay cannot be negative")
            End If

            'see if it passed muster
            If errmsg.Count = 0 Then

                'add it
                AddedCommand = New clsSlowCommand(txtName.Text, txtFile.Text,
                                                  txtArgs.Text,
                                                  CInt(txtDelay.Text),
                                                  Me.m_WindowStyle)
                ' Registered the same way in add and edit mode; the edit constructor fills the
                ' fields, but a fresh command object is still created here.
                clsCommands.AddCommand(AddedCommand)

                'done
                Me.Close()

            Else
                'tell 'em what's wrong
                MessageBox.Show(Join(errmsg.ToArray, ", "), "SlowStarter",
                                MessageBoxButton.OK,
                                MessageBoxImage.Error)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Never overwrites a typed name, because it acts only when the name is empty and the file
    ''' exists; it prefers FileDescription and falls back to ProductName when the description is
    ''' empty.
    ''' </summary>
    Private Sub FillEmptyName()
        Try

            If txtName.Text = String.Empty AndAlso
                IO.File.Exists(txtFile.Text) Then
                Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(txtFile.Text)
                If fvi.FileDescription = String.Empty Then
                    txtName.Text = fvi.ProductName
                Else
                    txtName.Text = fvi.FileDescription
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub rbMaximized_Click(ByVal sender As Object,
                                  ByVal e As System.Windows.RoutedEventArgs) Handles rbMaximized.Click
        m_WindowStyle = ProcessWindowStyle.Maximized
    End Sub

    Private Sub rbMinimized_Click(ByVal sender As Object,
                                  ByVal e As System.Windows.RoutedEventArgs) Handles rbMinimized.Click
        m_WindowStyle = ProcessWindowStyle.Minimized
    End Sub

    Private Sub rbNormal_Click(ByVal sender As Object,
                               ByVal e As System.Windows.RoutedEventArgs) Handles rbNormal.Click
        m_WindowStyle = ProcessWindowStyle.Normal
    End Sub

    ''' <summary>
    ''' A path typed by hand gets the same name fill as one picked with the browse button.
    ''' </summary>
    Private Sub txtFile_LostFocus(ByVal sender As Object,
                                  ByVal e As System.Windows.RoutedEventArgs) Handles txtFile.LostFocus
        FillEmptyName() 'fill name from version info, if available
    End Sub

#End Region

End Class
