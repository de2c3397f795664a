' Appends one semicolon-separated entry to a text log in the application directory, creating the
' file with a timestamped header the first time. If the directory or file is read-only, or any
' exception occurs, a message box is shown and False is returned instead of writing.
Imports System
Imports System.IO
Namespace Hydrology
Partial Module LogWriter

        ''' <summary>
        ''' The parameters are ByRef but are never assigned here, so callers' values stay unchanged;
        ''' bDate decides whether a date and time field ends the entry.
        ''' </summary>
        Public Function ETR_WriteLogEntry(ByRef sMessage As String, ByRef sFunction As String, _
                    ByRef bDate As Boolean) As Boolean
            ' *****************************************************************************
            ' Purpose - Adds log entries to the standard SelvaTro log file
            '
            ' Variables - sMessage - message to be added to the file
            '                       
            ' Returns TRUE on success. FALSE on failure.
            ' *****************************************************************************

            Try
                ' Variables for local use
                Dim strErrorFile As String
                Dim fileError As System.IO.FileInfo
                Dim strAppPath As String

                ' always try to save the data entries to text file

                strAppPath = ETR_GetAppPath()
                strErrorFile = strAppPath & ETR_ERROR_FILE
                Dim SelvaTroDir As New DirectoryInfo(strAppPath)
                ' The bitwise And isolates the ReadOnly flag; a nonzero result means the directory
                ' attribute is set, so no write is attempted.
                If (SelvaTroDir.Attributes And FileAttributes.ReadOnly) > 0 Then
                    MsgBox("The SelvaTro directory has been set to READ ONLY !" & vbNewLine & _
                            "The entry that you tried to add is not able to be saved to the text file." & vbCrLf & _
                            "Please contact your System Administrator to change the directory path.", MsgBoxStyle.OkOnly)
                    Return False
                End If

                ' if file does not yet exists then create it
                fileError = New FileInfo(strErrorFile)

                ' The header is written only when the file is absent; FileInfo caches its state,
                ' so a new instance is taken afterwards to read IsReadOnly of the newly created
                ' file.
                If Not fileError.Exists Then
                    Using writer As StreamWriter = File.CreateText(strErrorFile)
                        writer.WriteLine("Log file Generated at : " & Today & "  " & TimeOfDay)
                        writer.WriteLine("----------------------------------------------------------------------")
                        writer.Close()
                    End Using

                    ' refresh the file information.
                    fileError = New FileInfo(strErrorFile)
                End If

                If fileError.IsReadOnly Then
                    Dim Result As MsgBoxResult = MsgBox("This file has been set to READ ONLY" & vbNewLine & _
                     "The entry that you tried to add is not able to be saved to the message text file.", _
                     MsgBoxStyle.OkOnly)
                    Return False
                Else
                    Using sw As StreamWriter = File.AppendText(strErrorFile)
                        ' With bDate the line has three fields, for example message;function;date
                        ' time; otherwise it is just message;function.
                        If bDate Then
                            sw.WriteLine(sMessage & ";" & sFunction & ";" & Today & "  " & TimeOfDay)
                        Else
                            sw.WriteLine(sMessage & ";" & sFunction)
                        End If
                        sw.Close()
                    End Using
                    Return True
                End If

            Catch ex As Exception
                ' Any exception raised anywhere in the Try block ends here, with a message box and
                ' False.
                Dim result As MsgBoxResult = MsgBox("This module is not localized!" & _
                        "the following feature may not be avaliable " & _
                        "in your current development environment" & vbCrLf & _
                        "Error Raised in SaveToLogFile", MsgBoxStyle.OkOnly)
                Return False
            End Try
        End Function

End Module
End Namespace
