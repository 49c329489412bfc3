' Trace listener that appends each trace message as one tab-separated line to a log file in a
' fixed subfolder of the common application data folder. The constructor builds the path, creates
' the folder if it is missing and, when the log has grown past 100,000,000 bytes, rotates it to a
' .bak file. WriteOutputLine formats the TraceMessage supplied by the base class and appends it to
' the file, retrying when the write fails.
Option Explicit On
Option Strict On
Imports System.IO
Imports System.Threading

<CLSCompliant(True)> _
Public Class FileTraceListenerClass
    Inherits TraceListenerBaseclass

    ''' <summary>
    ''' Full path of the log file, set once by the constructor and reused by every write.
    ''' </summary>
    Private TraceFilenameStringM As String = ""

    Public Sub New()
        Dim DirectoryString As String
        Dim BackupFilenameString As String
        Dim BackupFileExistsBoolean As Boolean
        DirectoryString = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & System.IO.Path.DirectorySeparatorChar & "Contoso" & System.IO.Path.DirectorySeparatorChar & "Tracelogs"
        TraceFilenameStringM = DirectoryString & System.IO.Path.DirectorySeparatorChar & "MedicsTrace.log"
        If Not Directory.Exists(DirectoryString) Then Directory.CreateDirectory(DirectoryString)
        If File.Exists(TraceFilenameStringM) Then
            ' Rotation is checked only when a listener is constructed, so one instance keeps
            ' appending past the limit until another instance is created.
            If My.Computer.FileSystem.GetFileInfo(TraceFilenameStringM).Length > 100000000 Then
                ' Same folder and base name with a .bak extension, so MedicsTrace.log becomes
                ' MedicsTrace.bak.
                BackupFilenameString = Path.GetDirectoryName(TraceFilenameStringM) & System.IO.Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(TraceFilenameStringM) & ".bak"
                ' True lets the move go ahead; it becomes False only when deleting an old backup
                ' fails, and the move is then skipped instead of being attempted onto an existing
                ' file.
                BackupFileExistsBoolean = True
                If File.Exists(BackupFilenameString) Then
                    Try : File.Delete(BackupFilenameString) : Catch ex As Exception : BackupFileExistsBoolean = False : End Try
                End If
                If BackupFileExistsBoolean Then
                    ' A failed move is ignored and logging continues into the large file.
                    Try : File.Move(TraceFilenameStringM, BackupFilenameString) : Catch ex As Exception : End Try
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub WriteOutputLine()
        Dim MessageStringBuilder As New System.Text.StringBuilder
        Dim TraceMessageObject As TraceMessageClass = TraceMessage

        ' Output field order is date, product code, version, user name, entity, source, level
        ' name, message ID, text and stack, with a tab between each pair.
        MessageStringBuilder.Append(TraceMessageObject.TraceInfo.DateStamp.ToString(FORMAT_DATE))
        MessageStringBuilder.Append(ControlChars.Tab)
        MessageStringBuilder.Append(TraceMessageObject.ApplicationInfo.ApplicationProductCode)
        MessageStringBuilder.Append(ControlChars.Tab)
        MessageStringBuilder.Append(TraceMessageObject.ApplicationInfo.ApplicationVersion.ToString)
        MessageStringBuilder.Append(ControlChars.Tab)
        MessageStringBuilder.Append(TraceMessageObject.ApplicationInfo.ClientUsername)
        MessageStringBuilder.Append(ControlChars.Tab)
        MessageStringBuilder.Append(TraceMessageObject.ApplicationInfo.ClientEntity)
        MessageStringBuilder.Append(ControlChars.Tab)
        MessageStringBuilder.Append(TraceMessageObject.TraceInfo.Source)
        MessageStringBuilder.Append(ControlChars.Tab)
        MessageStringBuilder.Append(TraceMessageObject.TraceInfo.SourceLevel.ToString)
        MessageStringBuilder.Append(ControlChars.Tab)
        MessageStringBuilder.Append(TraceMessageObject.TraceInfo.MessageID.ToString)
        MessageStringBuilder.Append(ControlChars.Tab)
        MessageStringBuilder.Append(TraceMessageObject.TraceInfo.MessageText)
        MessageStringBuilder.Append(ControlChars.Tab)
        MessageStringBuilder.Append(TraceMessageObject.TraceInfo.Stack)

        Dim LogWrittenBoolean As Boolean = False
        Dim RetryCountInteger As Integer = 0
        Dim Randomize As New System.Random

        ' Each attempt opens the file in append mode and closes it again; after a failure the loop
        ' waits a random 5 to 19 ms and tries again, and the 1001st consecutive failure rethrows
        ' the exception.
        Do Until LogWrittenBoolean
            Try
                Dim StreamWriter As New StreamWriter(TraceFilenameStringM, True)
                StreamWriter.WriteLine(MessageStringBuilder.ToString)
                StreamWriter.Close()
                LogWrittenBoolean = True
            Catch ex As Exception
                RetryCountInteger += 1
                If RetryCountInteger > 1000 Then Throw ex
                Thread.Sleep(Randomize.Next(5, 20))
            End Try
        Loop

        TraceMessageObject = Nothing
    End Sub
End Class
