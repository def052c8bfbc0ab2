' Writes messages either to the Windows event log or to a daily text file. WriteToEventLog
' registers its source on first use and reports success as a Boolean. The two AppendToLogFile
' overloads differ only in the folder they write to, and both let file errors reach the caller.
Imports System.IO
Namespace BusinessLayer
Public Class CLS_EventLog
    ''' <summary>
    ''' Creating a missing source usually needs administrative rights; that failure, like any other,
    ''' returns False instead of throwing.
    ''' </summary>
    Public Shared Function WriteToEventLog(ByVal Entry As String, Optional ByVal AppName As String = "Minetra", Optional ByVal EventType As EventLogEntryType = EventLogEntryType.Information, Optional ByVal LogName As String = "Application") As Boolean
        Dim objEventLog As New EventLog

        Try
            'Registers Application to EventLog
            If (Not EventLog.SourceExists(AppName)) Then EventLog.CreateEventSource(AppName, LogName)

            'Writes on Log
            objEventLog.Source = AppName
            objEventLog.WriteEntry(Entry, EventType)
            Return True
        Catch
            Return False
        Finally
            objEventLog.Dispose()
        End Try
    End Function

    Public Shared Sub AppendToLogFile(ByVal Message As String)
        'Define Directory
        Dim folderPath As String = Path.Combine(Environment.CurrentDirectory, "Log")
        If (Not Directory.Exists(folderPath)) Then Directory.CreateDirectory(folderPath)

        'Defines LogFile Name
        Dim fileName As String = Path.Combine(folderPath, String.Format("{0}{1}.txt", Path.GetFileName(folderPath), DateTime.Now.ToString("yyyyMMdd")))
        Dim sw As StreamWriter

        'Opens streamwriter
        If (Not File.Exists(fileName)) Then
            sw = File.CreateText(fileName)
        Else
            sw = File.AppendText(fileName)
        End If

        'Writes on LogFile and closes
        sw.WriteLine(String.Format("{0} -> {1}", DateTime.Now.ToString(), Message))
        sw.Flush()
        sw.Close()
    End Sub

    Public Shared Sub AppendToLogFile(ByVal Message As String, ByVal Path As String)
        'Define Directory
        Dim folderPath As String = Path
        If (Not Directory.Exists(folderPath)) Then Directory.CreateDirectory(folderPath)

        'Defines LogFile Name
        Dim fileName As String = System.IO.Path.Combine(folderPath, String.Format("{0}{1}.txt", System.IO.Path.GetFileName(folderPath), DateTime.Now.ToString("yyyyMMdd")))
        Dim sw As StreamWriter

        'Opens streamwriter
        If (Not File.Exists(fileName)) Then
            sw = File.CreateText(fileName)
        Else
            sw = File.AppendText(fileName)
        End If

        'Writes on LogFile and closes
        sw.WriteLine(String.Format("{0} -> {1}", DateTime.Now.ToString(), Message))
        sw.Flush()
        sw.Close()
    End Sub

End Class
End Namespace
