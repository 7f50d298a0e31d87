' Keeps the shared, name-keyed set of commands and stores it as a text file under the user's
' application data folder, with one JSON-serialized command per line. Load reads the file through
' AddCommand and then clears the dirty flag, so a freshly loaded set is not written back.
' AddCommand and RemoveCommand set the flag, and Save rewrites the whole file only while it is
' set. The runner walks the set by position through Count and GetCommand.
Imports Newtonsoft.Json

Public Class clsCommands

    ''' <summary>
    ''' Keyed by command name, so names are unique; shared by the whole process.
    ''' </summary>
    Private Shared dictCommands As New Generic.Dictionary(Of String, clsSlowCommand)
    ''' <summary>
    ''' Set by any add or remove and cleared only by Load; Save checks it but leaves it set.
    ''' </summary>
    Private Shared m_IsDirty As Boolean = False

    ''' <summary>
    ''' Pauses or resumes the countdown of every command: a held command's timer keeps ticking, but
    ''' its remaining seconds stay put.
    ''' </summary>
    Public Shared Sub SetOnHold(ByVal Hold As Boolean)

        For Each Command As clsSlowCommand In dictCommands.Values
            Command.OnHold = Hold
        Next

    End Sub

    Public Shared ReadOnly Property Count()

        Get
            Return dictCommands.Count
        End Get

    End Property

    Public Shared Sub AddCommand(ByVal Command As clsSlowCommand)

        Try

            ' A command whose name already exists replaces the old one instead of throwing, so
            ' with duplicate names in the file the last line wins.
            If dictCommands.ContainsKey(Command.Name) Then dictCommands.Remove(Command.Name)
            dictCommands.Add(key:=Command.Name, value:=Command)
            m_IsDirty = True

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing for an index outside 0 to Count-1, such as -1 or Count; the position follows
    ''' the dictionary's enumeration of its values.
    ''' </summary>
    Public Shared Function GetCommand(ByVal Index As Integer)

        If Index >= 0 AndAlso Index < dictCommands.Count Then
            Return dictCommands.Values(Index)
        Else
            Return Nothing
        End If

    End Function

    Public Shared Function GetCommand(ByVal Name As String)

        If dictCommands.ContainsKey(Name) Then
            Return dictCommands.Item(Name)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Creates the folder if needed; a missing file leaves the set unchanged.
    ''' </summary>
    Public Shared Sub Load()

        Try

            Dim AppDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Solnovia Ixvaza\SlowStarter"
            If Not IO.Directory.Exists(AppDataFolder) Then IO.Directory.CreateDirectory(AppDataFolder)
            Dim CommandFile As String = AppDataFolder & "\Commands.txt"

            If IO.File.Exists(CommandFile) Then

                Dim Lines = IO.File.ReadAllLines(CommandFile)

                ' Each line must hold one JSON object for a command; the first line that fails
                ' ends the loop through the catch, and commands read before it stay added.
                For Each Line In Lines
                    AddCommand(JsonConvert.DeserializeObject(Of clsSlowCommand)(Line))
                Next

            End If

            m_IsDirty = False

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when a command with that name existed and was removed.
    ''' </summary>
    Public Shared Function RemoveCommand(ByVal Name As String) As Boolean

        Try

            If dictCommands.ContainsKey(Name) Then
                dictCommands.Remove(Name)
                m_IsDirty = True
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Function

    Public Shared Sub Save()

        Try

            If m_IsDirty Then

                Dim CommandFile As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Solnovia Ixvaza\SlowStarter\Commands.txt"
                Dim sb As New Text.StringBuilder

                For Each Command As clsSlowCommand In dictCommands.Values
                    Dim Line = JsonConvert.SerializeObject(Command)
                    sb.AppendLine(Line)
                Next

                ' WriteAllText replaces the file's contents with the full current set.
                IO.File.WriteAllText(CommandFile, sb.ToString)

            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

End Class
