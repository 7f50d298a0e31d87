' Appends timestamped lines to a log file under the user's application-data folder. The first
' write of each run rotates the file: any older backup is deleted and the existing log is renamed
' with an _old suffix, so the previous run's log is kept.
Imports System.IO

Public Class clsLogger
    Private Shared m_LogFile As String = String.Empty
    Private Shared Property Logging As Boolean = True
    Private Shared m_LogPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Solnovia Ixvaza\SlowStarter\"
    Public Shared Sub Log(Data As String)

        Try

            If Logging = True Then
                If Directory.Exists(m_LogPath) = False Then
                    Directory.CreateDirectory(m_LogPath)
                End If
                ' m_LogFile stays empty until the first call, so rotation happens once per
                ' process.
                If m_LogFile = String.Empty Then
                    m_LogFile = m_LogPath + "SlowStarter.log"
                    Dim oldfile As String = m_LogFile.Replace(".log", "_old.log")
                    If File.Exists(oldfile) Then
                        File.Delete(oldfile)
                    End If
                    If File.Exists(m_LogFile) Then
                        File.Move(m_LogFile, oldfile)
                    End If
                End If
                Dim logdata As String = String.Format("{0} {1}{2}", Now.ToString, Data, vbCrLf)
                ' The True argument appends to the file instead of overwriting it.
                My.Computer.FileSystem.WriteAllText(m_LogFile, logdata, True)
            End If
        Catch ex As Exception
            ' ShowError logs too, so logging is off while it shows this failure.
            Logging = False
            clsError.ShowError(ex)
            Logging = True

        End Try
    End Sub
End Class
