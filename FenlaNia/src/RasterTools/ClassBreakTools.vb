' Turns slope values into class labels. Breaks come either from a text file, read and checked by
' ET_ClassBreaksFromFile and wrapped with logging by ET_GetClassBreaks, or from the fixed tables
' in ET_GetDefaultClassBreaks; each gives a dictionary from upper bound to label, added in
' ascending order and closed by a top class for large values. ET_GetSlopeCode finds the first
' bound the slope does not exceed, converting degrees to percent first when bPer is set.
Imports System.IO

Namespace RasterTools

    Partial Module ClassBreakTools


#Region "Property Helper Functions"

        ''' <summary>
        ''' Get the class break data from the settings file
        ''' </summary>
        Public Function ET_GetClassBreaks(ByVal sBreaksFile As String, ByVal bPer As Boolean) As Dictionary(Of Double, String)
            ' Any exception is logged twice and turned into Nothing; a Nothing returned by the
            ' reader itself passes straight through.
            Try
                Dim classBreaks As Dictionary(Of Double, String)
                classBreaks = ET_ClassBreaksFromFile(sBreaksFile, bPer)

                Return classBreaks

            Catch ex As Exception
                ET_WriteLogEntry(Err.Description, "ET_GetClassBreaks", False)
                ET_WriteLogEntry("ET_GetClassBreaks: Error while getting class breaks", "ET_GetClassBreaks", False)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Populates a Dictionary with the class break values read from a file.
        ''' </summary>
        Public Function ET_ClassBreaksFromFile(ByVal sInFileName As String, ByVal bPer As Boolean) As Dictionary(Of Double, String)
            ' Each line must read 'break label' with exactly one space; breaks must be numeric,
            ' non-negative, not decreasing, and at most 90 when bPer is False. A broken rule, a
            ' missing file or an exception returns Nothing.
            Dim dBreak As Double
            Dim sClassBreaksCustom As String = String.Empty
            Dim dClassBreaksCustom As Dictionary(Of Double, String)
            Dim dOldBreak As Double
            Try

                dClassBreaksCustom = New Dictionary(Of Double, String)

                Dim fi As New FileInfo(sInFileName)

                If fi.Exists Then
                    Using sr As StreamReader = fi.OpenText
                    Dim s As String
                    Do While sr.Peek() >= 0
                        s = sr.ReadLine()
                        ' A line that does not split into exactly two parts, a blank line
                        ' included, rejects the whole file.
                        If UBound(Split(s, " ")) <> 1 Then
                            ET_ClassBreaksFromFile = Nothing
                            Exit Function
                        End If
                        ' A line whose first part is not a number, such as a heading, is skipped,
                        ' but it still had to pass the two-part check.
                        If IsNumeric(Split(s, " ")(0)) = False Then Continue Do

                        dBreak = CDbl(Split(s, " ")(0))


                        If dBreak < 0 Then
                            ET_ClassBreaksFromFile = Nothing
                            Exit Function
                        End If
                        If bPer = False Then
                            If dBreak > 90 Then
                                ET_ClassBreaksFromFile = Nothing
                                Exit Function
                            End If
                        End If
                        ' dOldBreak starts at 0 and then holds the previous break; an equal break
                        ' passes here, but the duplicate key makes Add throw, which ends in
                        ' Nothing.
                        If dBreak < dOldBreak Then
                            ET_ClassBreaksFromFile = Nothing
                            Exit Function
                        End If

                        dOldBreak = (dBreak)
                        sClassBreaksCustom = Trim(Split(s, " ")(1))
                        dClassBreaksCustom.Add(dBreak, sClassBreaksCustom)

                    Loop
                    End Using
                    ' The top class label follows the last one read: a last label of 7 gives 8, a
                    ' last label of Steep gives 'Class Steep', and a file with no data lines gives
                    ' 'Class '.
                    If IsNumeric(sClassBreaksCustom) Then
                        sClassBreaksCustom = CStr(CLng(sClassBreaksCustom) + 1)
                    Else
                        sClassBreaksCustom = "Class " & sClassBreaksCustom
                    End If
                    ' Key 1000000 closes the table so slopes beyond the last break still get a
                    ' class.
                    dClassBreaksCustom.Add(1000000, sClassBreaksCustom)

                Else
                    ET_ClassBreaksFromFile = Nothing
                    Exit Function
                End If

                ET_ClassBreaksFromFile = dClassBreaksCustom

            Catch ex As Exception

                Dim sMessage As String
                sMessage = Err.Description & ET_GetVerString()
                ET_WriteLogEntry(sMessage, "ET_ClassBreakFromFile", False)
                ET_ClassBreaksFromFile = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Populates a Dictionary with the default class break values.
        ''' </summary>
        Public Function ET_GetDefaultClassBreaks(ByVal bPer As Boolean) As Dictionary(Of Double, String)

            Dim dClassBreaksDefault As Dictionary(Of Double, String)

            Try
                dClassBreaksDefault = New Dictionary(Of Double, String)

                ' Percent breaks end at 1000 and degree breaks at 90, and each top entry acts as
                ' the upper class for its unit.
                If bPer = True Then
                    dClassBreaksDefault.Add(1, "1 % (Class 1) ")
                    dClassBreaksDefault.Add(2, "2 % (Class 2) ")
                    dClassBreaksDefault.Add(5, "5 % (Class 3) ")
                    dClassBreaksDefault.Add(10, "10 % (Class 4) ")
                    dClassBreaksDefault.Add(20, "20 % (Class 5) ")
                    dClassBreaksDefault.Add(50, "50 % (Class 6) ")
                    dClassBreaksDefault.Add(100, "100 % (Class 7) ")
                    dClassBreaksDefault.Add(1000, " > 100 % (Class 8) ")
                Else
                    dClassBreaksDefault.Add(0.5, " 0.5" & Chr(176))
                    dClassBreaksDefault.Add(1.5, " 1.5" & Chr(176) & " - 0.5" & Chr(176))
                    dClassBreaksDefault.Add(3, " 3.0" & Chr(176) & " - 1.5" & Chr(176))
                    dClassBreaksDefault.Add(6, " 6.0" & Chr(176) & " - 3.0" & Chr(176))
                    dClassBreaksDefault.Add(12, " 12.0" & Chr(176) & " - 6.0" & Chr(176))
                    dClassBreaksDefault.Add(25, " 25.0" & Chr(176) & " - 12.0" & Chr(176))
                    dClassBreaksDefault.Add(45, " 45.0" & Chr(176) & " - 25.0" & Chr(176))
                    dClassBreaksDefault.Add(90, " > 45.0" & Chr(176))
                End If

                Return dClassBreaksDefault

            Catch

                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Based on the passed slope value, get the class values assigned to it.
        ''' </summary>
        Public Function ET_GetSlopeCode(ByVal breakDic As Dictionary(Of Double, String), ByVal dSl As Double, ByVal bPer As Boolean) As String
            ' Scans the breaks in the dictionary's enumeration order, which must be ascending as
            ' the readers build it, and returns the label of the first bound at or above the
            ' slope.
            Dim dOldClass As Double
            Dim ddClassKey As Double
            Dim lClassNumber As Long

            Dim sSlopeCode As String = ""
            Try
                Dim dPI As Double
                dPI = 4 * Math.Atan(1)

                Dim dSlp As Double

                If bPer = True Then
                    ' Degrees become percent rounded to two places: the tangent of 10 degrees
                    ' times 100 gives 17.63, which falls in the default 20 % class.
                    dSlp = Math.Round(Math.Tan((dSl * dPI) / (180)) * 100, 2)
                Else
                    dSlp = dSl
                End If

                lClassNumber = 0

                For Each ddClassKey In breakDic.Keys
                    If lClassNumber = 0 Then
                        ' The first class is closed at both ends, from 0 up to its bound, so a
                        ' slope of exactly 0 is matched.
                        If dSlp >= 0 And dSlp <= ddClassKey Then
                            sSlopeCode = breakDic(ddClassKey)
                            Exit For
                        End If
                    Else
                        ' Later classes take values above the previous bound up to their own: with
                        ' the default degree breaks, 2 lies above 1.5 and within 3, so it gets the
                        ' 3.0 label.
                        If dSlp > dOldClass And dSlp <= ddClassKey Then
                            sSlopeCode = breakDic(ddClassKey)
                            Exit For
                        End If
                    End If
                    lClassNumber = lClassNumber + 1
                    dOldClass = ddClassKey
                    ' Keeping the latest label means a slope above every bound, or below 0,
                    ' returns the last class's label; an empty dictionary returns an empty string.
                    sSlopeCode = breakDic(ddClassKey)
                Next

                Return sSlopeCode

            Catch ex As Exception
                ' On an exception the label found so far is returned, or an empty string if none
                ' was found.
                Return sSlopeCode

            End Try

        End Function

#End Region


    End Module

End Namespace
