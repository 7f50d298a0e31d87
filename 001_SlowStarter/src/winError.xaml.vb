' Window that shows an exception with the product name, version, time and OS, and can hand those
' details to the mail program as a mailto link. The exception is passed to the constructor and
' shown when the window loads. The email button builds its message from the text boxes filled at
' that point, and it closes the window whether or not the mail program opens.
Imports System.Windows

Public Class winError

    Private m_Ex As Exception

    Public Sub New(ByVal ex As Exception)

        InitializeComponent()
        m_Ex = ex

    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click

        Me.Close()

    End Sub

    Private Sub winError_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        With My.Application.Info
            txtProgram.Text = .ProductName
            ' Shows three parts only, e.g. 1.4.2 for version 1.4.2.0.
            txtVersion.Text = $"{.Version.Major}.{.Version.Minor}.{.Version.Build}"
        End With

        txtTime.Text = Now.ToShortDateString & " " & Now.ToLongTimeString
        txtOS.Text = My.Computer.Info.OSFullName
        txtError.Text = FilterErrorText(m_Ex.ToString)

    End Sub

    Private Function FilterErrorText(ByVal ErrorText As String) As String

        Dim sb As New Text.StringBuilder()
        ' Splitting on CR alone leaves each later record starting with LF, so the joined result
        ' keeps one LF between lines; the email handler turns those into CRLF.
        Dim Records = ErrorText.Split(vbCr)

        ' The first record carries the exception type and message; later records are kept only if
        ' they are stack frames naming a .vb file and line.
        sb.Append(Records(0))

        For Each Record In Records
            If Record.Contains(".vb:") Then sb.Append(Record)
        Next

        Return sb.ToString

    End Function

    Private Sub btnEmail_Click(sender As Object, e As RoutedEventArgs) Handles btnEmail.Click

        Try
            Dim sDest As String = "developer@mail.example"
            Dim sSubj As String = $"Error in {txtProgram.Text}"
            ' The error text is percent-encoded, its line breaks as %0D%0A, because a mailto URI
            ' cannot carry raw line breaks or reserved characters.
            Dim sMess As String = $"{txtProgram.Text} ver. {txtVersion.Text}%0D%0ATime: {txtTime.Text}%0D%0AOS: {txtOS.Text}%0D%0A%0D%0A{Uri.EscapeDataString(txtError.Text.Replace(vbLf, vbCrLf))}"
            Dim sEmail As String = $"mailto:{sDest}?subject={sSubj}&body={sMess}"

            ' Starting a mailto URI hands it to whatever program is registered for that scheme.
            Process.Start(sEmail)
        Catch ex As Exception
            MessageBox.Show("Unable to create email")
        Finally
            Me.Close()
        End Try

    End Sub

End Class
