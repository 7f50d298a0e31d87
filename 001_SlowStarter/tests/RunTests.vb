Imports System.IO
Imports System.Threading
Imports Xunit

Public Class RunTests

    Private Shared Function WaitFor(Condition As Func(Of Boolean), Seconds As Integer) As Boolean
        Dim Until = Now.AddSeconds(Seconds)
        While Not Condition() AndAlso Now < Until
            Thread.Sleep(100)
        End While
        Return Condition()
    End Function

    <Fact>
    Public Sub HeldCommandStartsOnlyWhenReleased()
        Dim Trace = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)
        Dim Started As Boolean = False
        Dim Command As New clsSlowCommand("Touch", "/usr/bin/touch", Trace, 1, ProcessWindowStyle.Normal)
        AddHandler Command.CommandFinished, Sub(c) Started = True
        clsStatus.Initialize()
        clsCommands.AddCommand(Command)
        clsCommands.SetOnHold(True)

        Command.Initiate()
        Assert.False(WaitFor(Function() Started OrElse File.Exists(Trace), 3))

        clsCommands.SetOnHold(False)
        Assert.True(WaitFor(Function() Started AndAlso File.Exists(Trace), 5))
        clsCommands.RemoveCommand("Touch")
        File.Delete(Trace)
    End Sub

    <Fact>
    Public Sub ZeroDelayCommandStartsWithinInitiate()
        Dim Trace = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)
        Dim Started As Boolean = False
        Dim Command As New clsSlowCommand("Touch now", "/usr/bin/touch", Trace, 0, ProcessWindowStyle.Normal)
        AddHandler Command.CommandFinished, Sub(c) Started = True
        clsStatus.Initialize()

        Command.Initiate()
        Assert.True(Started)
        Assert.True(WaitFor(Function() File.Exists(Trace), 5))
        File.Delete(Trace)
    End Sub

End Class
