' Output pickers of the wizards: a save dialog that fills an FCdetails record.
Imports System.IO

Namespace RasterTools
Partial Module ElevationTools

    ' Lets the user name the output feature class (a shapefile, or a class inside a .gdb folder) and
    ' fills checkFC. sTitle is the dialog title, or the proposed file name when it ends in ".shp".
    ' False when cancelled or when ET_CheckOutput refuses the location (its message is shown).
    Public Function ET_BrowseOutputFC(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Using dlg As New SaveFileDialog
            dlg.Filter = "Shapefile (*.shp)|*.shp|All files (*.*)|*.*"
            dlg.OverwritePrompt = True
            If sTitle IsNot Nothing AndAlso sTitle.EndsWith(".shp", StringComparison.OrdinalIgnoreCase) Then
                dlg.FileName = sTitle
            Else
                dlg.Title = sTitle
            End If
            If dlg.ShowDialog(pForm) <> DialogResult.OK Then Return False
            checkFC = ET_FCDetailsOf(dlg.FileName)
        End Using
        Dim sMessage As String = ""
        If ET_CheckOutput(checkFC, sMessage) Then Return True
        MsgBox(sMessage, MsgBoxStyle.OkOnly)
        Return False
    End Function

    ' The FCdetails record of an output path (folder or geodatabase location).
    Public Function ET_FCDetailsOf(ByVal sFullName As String) As FCdetails
        Dim fc As New FCdetails
        Dim sName As String = ""
        fc.fullName = sFullName
        fc.locationPath = WorkspaceTypeResolver.ET_WorkspaceOf(sFullName, sName)
        fc.className = sName
        fc.baseName = Path.GetFileNameWithoutExtension(sName)
        Select Case Path.GetExtension(fc.locationPath).ToLowerInvariant()
            Case ".gdb" : fc.locationCategory = "File GDB"
            Case ".mdb" : fc.locationCategory = "Personal GDB"
            Case Else : fc.locationCategory = "Folder"
        End Select
        fc.locationWritable = Directory.Exists(fc.locationPath)
        fc.classExists = FieldConverter.ET_DatasetExists(sFullName)
        fc.classReplace = fc.classExists
        fc.classValid = FieldConverter.ET_IsValidName(sName)
        Return fc
    End Function

    Public Function ET_Data(ByVal sTitle As String, ByRef fc As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, fc, pForm)
    End Function
    Public Function ET_GetFCname(ByVal sTitle As String, ByRef fc As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, fc, pForm)
    End Function
    Public Function ET_GetFileName(ByVal sTitle As String, ByRef fc As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, fc, pForm)
    End Function
    Public Function ET_GetFileNames(ByVal sTitle As String, ByRef fc As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, fc, pForm)
    End Function
    Public Function ET_GetNewFeatureClassInfo(ByVal sTitle As String, ByRef fc As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, fc, pForm)
    End Function
    Public Function ET_SelectOutputFC(ByVal sTitle As String, ByRef fc As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, fc, pForm)
    End Function
    Public Function ET_SelectResultFC(ByVal sTitle As String, ByRef fc As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, fc, pForm)
    End Function
    Public Function ET_SetDialogProps(ByVal sTitle As String, ByRef fc As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, fc, pForm)
    End Function
    Public Function ET_ShowSaveFeatureClassDialog(ByVal sTitle As String, ByRef fc As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, fc, pForm)
    End Function
    Public Function FC_Details_1(ByVal sTitle As String, ByRef fc As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, fc, pForm)
    End Function
    Public Function GetFeatureDataSet_2(ByVal sTitle As String, ByRef fc As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, fc, pForm)
    End Function
    Public Function GetShapeFileName(ByVal sTitle As String, ByRef fc As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, fc, pForm)
    End Function
    Public Function ET_ResultLayer(ByVal sTitle As String, ByRef fc As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, fc, pForm)
    End Function
    Public Function ETS_GetOutputFC(ByVal sTitle As String, ByRef fc As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, fc, pForm)
    End Function

End Module
End Namespace
