Imports VB = Microsoft.VisualBasic
Imports ETSCommonApp
Imports System.IO.StreamWriter
Imports System.IO


Namespace RasterTools
Module LogFile

    ''' <summary>
    ''' Writes to the ETLog.txt file
    ''' </summary>
    ''' <param name="sMessage">The message to write to the log</param>
    ''' <param name="sFunction">The function name calling</param>
    ''' <param name="bDate">include date in output</param>
    ''' <returns>boolean success</returns>
    Public Function ET_WriteLogEntry(ByRef sMessage As String, Optional ByRef sFunction As String = "", Optional ByRef bDate As Boolean = False) As Boolean

        Dim sFileName As String
        Dim sPath As String
        Dim dir As DirectoryInfo
        Dim logFile As FileInfo

        Try 'Open the file for writing, create it if it doesn't exist

            sPath = ET_GetAppAdminDir()
            sFileName = sPath + "\ETLog.txt"

            'If we can't get to the path to write the text file to then warn the user and cancel.
            dir = New DirectoryInfo(sPath)

            ' Only the folder's ReadOnly attribute is tested; any other attribute lets the write
            ' go ahead.
            If (dir.Attributes And FileAttributes.ReadOnly) <= 0 Then
            Else
                Dim x As MsgBoxResult = MsgBox("Log File Path is inaccessible", , Nothing)
                Return False
            End If


            'get the text file.  If it doesn't exist then create it and write the header info to it
            logFile = New FileInfo(sFileName)

            ' A new file gets the two header lines before the first entry is appended.
            If logFile.Exists = False Then
                Using sw As StreamWriter = File.CreateText(sFileName)

                    sw.WriteLine(">>>>>>>>>> ET Log file created " & Today & " at" & TimeOfDay)
                    sw.WriteLine(">>>>>>>>>> ET Session started")
                    sw.Close()
                End Using
                ' Re-read so IsReadOnly describes the file just created, not the earlier missing
                ' one.
                logFile = New FileInfo(sFileName)
            End If

            If logFile.IsReadOnly = True Then
                Dim x As MsgBoxResult = MsgBox("Log File is Read Only, unable to record log entry", , Nothing)
                Return False
            End If

            Using sw As StreamWriter = File.AppendText(sFileName)
                ' Without bDate an entry looks like "Saved>>>Export"; with it, the date and time
                ' of day follow.
                If bDate Then
                    sw.WriteLine(sMessage & ">>>" & sFunction & " at " & Today & " at" & TimeOfDay)
                Else
                    sw.WriteLine(sMessage & ">>>" & sFunction)
                End If
                sw.Close()
            End Using

            Return True

        Catch
            Dim Response As MsgBoxResult = MsgBox("Log File Write Error", , Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resets the ETLog.txt file, creating it if it does not exist
    ''' </summary>
    ''' <returns>boolean success</returns>
    Public Function ET_ClearLog() As Boolean

        Dim sFileName As String
        Dim sPath As String
        Dim logFile As FileInfo
        Dim dir As DirectoryInfo

        Try 'Open the file for writing, either reset it or create it if it doesn't exist

            sPath = ET_GetAppAdminDir()
            sFileName = ET_GetAppAdminDir() + "\ETLog.txt"

            logFile = New FileInfo(sFileName)

            'If we can't get to the path 
            dir = New DirectoryInfo(sPath)
            ' CreateText truncates an existing file, so clearing leaves just the two header lines.
            If logFile.Exists = True Then
                If logFile.IsReadOnly = True Then
                    Dim x As MsgBoxResult = MsgBox("Log File is Read Only, unable to record log entry", , Nothing)
                    Return False
                Else
                    Using sw As StreamWriter = File.CreateText(sFileName)

                        sw.WriteLine(">>>>>>>>>> ET Log file created " & Today & " at" & TimeOfDay)
                        sw.WriteLine(">>>>>>>>>> ET Session started")
                        sw.Close()
                    End Using
                End If
            Else
                ' The folder check runs only when the file does not exist yet.
                If (dir.Attributes And FileAttributes.ReadOnly) <= 0 Then
                Else
                    Dim x As MsgBoxResult = MsgBox("Log File Path is inaccessible", , Nothing)
                    Return False
                End If
                Using sw As StreamWriter = File.CreateText(sFileName)

                    sw.WriteLine(">>>>>>>>>> ET Log file created " & Today & " at" & TimeOfDay)
                    sw.WriteLine(">>>>>>>>>> ET Session started")
                    sw.Close()
                End Using
            End If

            Return True

        Catch
            Dim Response As MsgBoxResult = MsgBox("Log File Write Error", , Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns False when the file is missing or reading fails; strLog keeps its old value then.
    ''' Each line is prefixed with a CRLF, so the text starts with an empty line.
    ''' </summary>
    Public Function ET_ReadLog(ByRef strLog As String) As Boolean

        Dim sFileName As String
        Dim sPath As String
        Dim myFileInfo As FileInfo
        Dim strEntireLog As String = ""
        Dim i As Integer = 0

        Try

            sPath = ET_GetAppAdminDir()
            sFileName = ET_GetAppAdminDir() + "\ETLog.txt"
            myFileInfo = New FileInfo(sFileName)
            If myFileInfo.Exists Then
                Dim myStreamReader As StreamReader = myFileInfo.OpenText()


                Do While myStreamReader.Peek() >= 0

                    strEntireLog += vbCrLf + myStreamReader.ReadLine()

                    ' The counter is raised after this check, so 502 lines are read before the
                    ' notice is added and True is returned.
                    If i > 500 Then
                        strLog = strEntireLog & vbCrLf & ">>>ET Log: this file cannot be displayed as it is too long"
                        myStreamReader.Close()
                        Return True
                    End If

                    i += 1
                Loop

                myStreamReader.Close()
                strLog = strEntireLog

                Return True
            Else
                Return False

            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    ' Folder of ETLog.txt: the product's folder in the user's application data, made when missing.
    Private Function ET_GetAppAdminDir() As String
        Dim sPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "FenlaNia")
        Directory.CreateDirectory(sPath)
        Return sPath
    End Function

End Module
End Namespace
