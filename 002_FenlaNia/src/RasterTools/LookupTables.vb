Namespace RasterTools
    Module LookupTables
        Friend DefaultString As String = ""
        ''' <summary>
        ''' VB array bounds are upper bounds, so this holds 21 entries, one for each element of
        ''' PrimaryStrings.
        ''' </summary>
        Friend PrimaryIndexes(20) As Integer
        Friend SecondaryIndexes(10) As Integer
        Friend PrimaryStrings() As String = {"", "", "", "", "", "", "", "", "", "", _
                                             "", "", "", "", "", "", "", "", "", "", _
                                             ""}
        Friend SecondaryStrings() As String = {"", "", "", "", "", "", "", "", "", "", _
                                               "", "", "", "", "", "", "", "", "", "", _
                                               ""}
    End Module
End Namespace
