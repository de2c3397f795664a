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
        ' The frame loaders. They would fill PrimaryIndexes and SecondaryIndexes from the product's
        ' signatures; those are not part of the sources and none is made, so each loader leaves both
        ' tables at zero and every frame check that sums them refuses.
        Private Sub ClearIndexes()
            Array.Clear(PrimaryIndexes, 0, PrimaryIndexes.Length)
            Array.Clear(SecondaryIndexes, 0, SecondaryIndexes.Length)
        End Sub

        Friend Sub GetFrame()
            ClearIndexes()
        End Sub

        Friend Sub CheckSigs()
            ClearIndexes()
        End Sub

        Friend Sub LoadIndexes()
            ClearIndexes()
        End Sub

        Friend Sub InitIndexes()
            ClearIndexes()
        End Sub

        Friend Sub qr()
            ClearIndexes()
        End Sub

        Friend Sub GetMemoryAvailable()
            ClearIndexes()
        End Sub

        Friend Sub CheckModuleID()
            ClearIndexes()
        End Sub

        Friend Sub ET_Globals_Initialize()
            ClearIndexes()
        End Sub

        Friend Sub ET_OperatingModus()
            ClearIndexes()
        End Sub

        Friend Sub ET_Setup_Variables()
            ClearIndexes()
        End Sub

        Friend Sub PRIVALIN_CheckRegistry()
            ClearIndexes()
        End Sub
    End Module
End Namespace
