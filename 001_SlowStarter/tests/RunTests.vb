Imports System.IO
Imports System.Threading
Imports Xunit

Public Class RunTests

    ''' <summary>
    ''' Polls every 100 ms until the condition holds or time runs out, then checks once more so
    ''' success at the deadline still counts.
    ''' </summary>
    Private Shared Function WaitFor(Condition As Func(Of Boolean), Seconds As Integer) As Boolean
        Dim Until = Now.AddSeconds(Seconds)
        While Not Condition() AndAlso Now < Until
            Thread.Sleep(100)
        End While
        Return Condition()
    End Function

    <Fact>
    Public Sub CommandsStartAfterTheirDelayButNotWhileHeld()
        ' Two unique temp paths; the file that touch creates proves its process ran.
        Dim Traces = {Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString), Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)}
        Dim AtOnce As New clsSlowCommand("Touch at once", "/usr/bin/touch", Traces(0), 0, ProcessWindowStyle.Normal)
        Dim Delayed As New clsSlowCommand("Touch later", "/usr/bin/touch", Traces(1), 1, ProcessWindowStyle.Normal)
        Dim Started As New List(Of String)
        For Each Command As clsSlowCommand In {AtOnce, Delayed}
            AddHandler Command.CommandFinished, Sub(c) Started.Add(c.Name)
        Next
        clsStatus.Initialize()

        AtOnce.Initiate()
        ' Checked with no wait, so a zero-delay command must raise CommandFinished before Initiate
        ' returns.
        Assert.Equal({"Touch at once"}, Started)
        Assert.True(WaitFor(Function() File.Exists(Traces(0)), 5))

        clsCommands.AddCommand(Delayed)
        clsCommands.SetOnHold(True)
        Delayed.Initiate()
        ' With the list on hold, the one-second delay passes, but for three seconds neither the
        ' event nor the file may appear.
        Assert.False(WaitFor(Function() Started.Count > 1 OrElse File.Exists(Traces(1)), 3))
        clsCommands.SetOnHold(False)
        ' Releasing the hold must let it run within five seconds.
        Assert.True(WaitFor(Function() Started.Count > 1 AndAlso File.Exists(Traces(1)), 5))

        clsCommands.RemoveCommand("Touch later")
        For Each Trace In Traces
            File.Delete(Trace)
        Next
    End Sub

End Class
