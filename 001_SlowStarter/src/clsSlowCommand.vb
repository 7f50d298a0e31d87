' Describes one program to launch, with its file, arguments and window style, plus a delay in
' seconds before launching it. Initiate either launches at once or starts a one-second timer that
' counts the delay down, pausing while OnHold is set. When the count reaches zero, the process is
' started and CommandFinished reports it. The public fields and the parameterless constructor let
' JSON deserialization fill a command.
Imports System.Diagnostics
Imports System.Timers

Public Class clsSlowCommand

    ''' <summary>
    ''' Raised after the process has been launched, not when it exits; a launch that throws does not
    ''' raise it.
    ''' </summary>
    Public Event CommandFinished(Command As clsSlowCommand)

    Private m_Timer As Timer
    ''' <summary>
    ''' Seconds left before launch; changed only on timer ticks.
    ''' </summary>
    Private m_Remain As Integer
    Public Name As String
    Public File As String
    Public Arguments As String
    ''' <summary>
    ''' Seconds to wait; 0 launches inside Initiate, on the caller's thread.
    ''' </summary>
    Public Delay As Integer
    Public winStyle As ProcessWindowStyle = ProcessWindowStyle.Normal
    Private m_Onhold As Boolean = False
    Public Property OnHold As Boolean
        Get
            Return m_Onhold
        End Get
        Set(value As Boolean)
            m_Onhold = value
        End Set
    End Property

    Public Sub New()


    End Sub

    Public Sub New(ByVal Name As String, ByVal File As String, ByVal Delay As Integer, ByVal WinStyle As ProcessWindowStyle)

        Me.New(Name, File, String.Empty, Delay, WinStyle)

    End Sub

    Public Sub New(ByVal Name As String, ByVal File As String, ByVal Arguments As String, ByVal Delay As Integer, ByVal WinStyle As ProcessWindowStyle)

        Me.Name = Name
        Me.File = File
        Me.Arguments = Arguments
        Me.Delay = Delay
        Me.winStyle = WinStyle

    End Sub

    Public Sub Initiate()

        Try

            If Delay = 0 Then
                RunCommand()
            Else
                m_Timer = New Timer
                AddHandler m_Timer.Elapsed, AddressOf m_Timer_Elapsed
                m_Remain = Delay
                m_Timer.Interval = 1000
                m_Timer.Start()
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub m_Timer_Elapsed(sender As Object, e As ElapsedEventArgs)

        Try

            ' Ticks while on hold leave the count unchanged, so holding pauses rather than cancels
            ' the wait. For Delay 3, the third tick not on hold, about 3 seconds in, brings the
            ' count to 0.
            If Not m_Onhold Then m_Remain -= 1

            If m_Remain = 0 Then

                ' The timer is stopped and released before launching, as each command is launched
                ' once.
                m_Timer.Stop()
                m_Timer = Nothing
                RunCommand()

            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub RunCommand()

        Try

            clsStatus.SetStatus($"Starting {Me.Name}")

            ' Start throws if the file cannot be launched, and the catch reports that through
            ' clsError.
            Dim P As New Process
            Dim PSI As New ProcessStartInfo
            PSI.FileName = File
            PSI.Arguments = Arguments
            PSI.WindowStyle = winStyle
            P.StartInfo = PSI
            P.Start()

            RaiseEvent CommandFinished(Me)

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

End Class
