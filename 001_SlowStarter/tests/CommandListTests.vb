Imports Xunit

Public Class CommandListTests

    <Fact>
    Public Sub ListOutlivesARestart()
        clsCommands.Load()
        clsCommands.AddCommand(New clsSlowCommand("Editor", "/usr/bin/editor", "old.txt", 5, ProcessWindowStyle.Normal))
        clsCommands.AddCommand(New clsSlowCommand("Mail", "/usr/bin/mail", 3, ProcessWindowStyle.Normal))
        ' Reuses the name Editor; after reloading, the checks expect this later entry's arguments,
        ' delay and window style.
        clsCommands.AddCommand(New clsSlowCommand("Editor", "/usr/bin/editor", "new.txt", 7, ProcessWindowStyle.Maximized))
        clsCommands.RemoveCommand("Mail")
        clsCommands.Save()

        ' Removed only in memory after Save, so the Load below must restore it from disk.
        clsCommands.RemoveCommand("Editor")
        clsCommands.Load()

        Dim Editor As clsSlowCommand = clsCommands.GetCommand("Editor")
        Assert.Equal("/usr/bin/editor", Editor.File)
        Assert.Equal("new.txt", Editor.Arguments)
        Assert.Equal(7, Editor.Delay)
        Assert.Equal(ProcessWindowStyle.Maximized, Editor.winStyle)
        ' Mail was removed before saving, so looking it up by name gives Nothing.
        Assert.Null(clsCommands.GetCommand("Mail"))
        ' Clears the entry and saves again so the stored list ends without it.
        clsCommands.RemoveCommand("Editor")
        clsCommands.Save()
    End Sub

End Class
