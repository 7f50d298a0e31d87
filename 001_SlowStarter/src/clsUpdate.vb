' Checks whether a newer version of a program is published. It downloads a list of program names
' and versions into a dictionary and compares the program's entry against the caller's x.y.z
' version. The assembly overload and the parameterless overload work out the name and a three-part
' version, then delegate to the string overload. Failures and missing data give an empty string
' instead of a version.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Reflection

Public Class clsUpdate

    Private Shared dict As Dictionary(Of String, String) ' Innehåller program och version

    Private Const VersionFile As String = "http://gsyren.example/Versions.txt"

    Public Shared Function CheckUpdate(ProgName As String, CurrentVersion As String) As String
        'Kontrollera om det finns en ny version av programmet. Om så är fallet returneras strängen med programversionen
        'I annat fall returneras en tom sträng
        Try
            ' If there is no network, or the list cannot be built, no update is reported.
            If NetworkInterface.GetIsNetworkAvailable = False Then Return String.Empty
            If Not BuildDictionary() Then Return String.Empty
            If dict.ContainsKey(ProgName) = False Then Return String.Empty ' Potentiellt nytt program - när vi ökar tillgängliga program vid uppdateringar kan gruppen få en felaktig uppdatering
            ' Exact string equality returns early. Otherwise NewExists decides, so a listed
            ' version older than the current one also gives an empty string.
            If dict(ProgName) = CurrentVersion Then
                Return String.Empty
            Else
                Dim newVersion As String = dict(ProgName)
                If Not NewExists(ProgName, CurrentVersion) Then
                    Return String.Empty
                Else
                    Return newVersion
                End If

            End If
        Catch ex As Exception
            clsError.ShowError(ex)
            Return String.Empty
        End Try
    End Function

    Public Shared Function CheckUpdate(assembly As Assembly) As String
        'Kontrollera om det finns en uppdatering av assemblyn
        Dim Info As String() = assembly.FullName.Split(","c)
        Dim ProgName As String = Info(0) 'Programnamnet
        Dim VersionPair As String() = Info(1).Split("="c)
        Dim FullVersion As String() = VersionPair(1).Split("."c)
        Dim Version As String = String.Join(".", FullVersion(0), FullVersion(1), FullVersion(2)) 'Versionen med max tre poster (x.x.x)
        Return CheckUpdate(ProgName, Version)

    End Function

    Public Shared Function CheckUpdate() As String
        Dim version As String
        With My.Application.Info.Version
            version = String.Format("{0}.{1}.{2}", .Major, .Minor, .Build)
        End With
        Return CheckUpdate(My.Application.Info.ProductName, version)

    End Function

    Private Shared Function BuildDictionary() As Boolean
        Dim Status As Boolean = False
        Try
            ' The dictionary is rebuilt on every call, so the list is downloaded again for each
            ' check.
            dict = New Dictionary(Of String, String)
            Using webc As New WebClient
                Dim stream As Stream
                Try
                    webc.Headers.Add("User-Agent: Other")
                    stream = webc.OpenRead(VersionFile)

                Catch ex As Exception
                    Return False
                End Try
                Using reader As New StreamReader(stream)

                    While reader.Peek >= 0
                        ' Split with no arguments splits on whitespace. Only lines with exactly
                        ' two fields are kept, and Status becomes True once one entry is added.
                        Dim line() As String = reader.ReadLine.Split
                        If line.Count = 2 Then
                            dict.Add(line(0), line(1))
                            Status = True
                        End If

                    End While
                End Using
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)

        End Try

        Return Status
    End Function

    Private Shared Function NewExists(ProgName As String, CurrentVersion As String) As Boolean
        Try
            ' Compares major, minor and build as integers. For example, current 1.10.0 against
            ' listed 1.9.5 returns False at the minor part because 10 > 9, which string ordering
            ' would get wrong. If all three parts are equal, it falls through to False.
            Dim v1() As String = CurrentVersion.Split(".")
            Dim v2() As String = dict(ProgName).Split(".")
            If CInt(v1(0)) > CInt(v2(0)) Then Return False
            If CInt(v1(0)) < CInt(v2(0)) Then Return True
            If CInt(v1(1)) > CInt(v2(1)) Then Return False
            If CInt(v1(1)) < CInt(v2(1)) Then Return True
            If CInt(v1(2)) > CInt(v2(2)) Then Return False
            If CInt(v1(2)) < CInt(v2(2)) Then Return True
        Catch ex As Exception
            clsError.ShowError(ex)

        End Try
        Return False
    End Function

End Class
