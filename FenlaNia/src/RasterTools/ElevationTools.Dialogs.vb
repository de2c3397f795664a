' Output pickers of the wizards: a save dialog that fills an FCdetails record.
Imports System.IO

Namespace RasterTools
Partial Module ElevationTools

    ' Lets the user name the output feature class (a shapefile, or a class inside a .gdb folder) and
    ' fills checkFC. sTitle is the dialog title, or the proposed file name when it ends in ".shp".
    ' False when cancelled or when ET_CheckOutput refuses the location (its message is shown).
    Public Function ET_BrowseOutputFC(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Using pDialog As New SaveFileDialog
            pDialog.Filter = "Shapefile (*.shp)|*.shp|All files (*.*)|*.*"
            pDialog.OverwritePrompt = True
            If sTitle IsNot Nothing AndAlso sTitle.EndsWith(".shp", StringComparison.OrdinalIgnoreCase) Then
                pDialog.FileName = sTitle
            Else
                pDialog.Title = sTitle
            End If
            If pDialog.ShowDialog(pForm) <> DialogResult.OK Then Return False
            checkFC = ET_FCDetailsOf(pDialog.FileName)
        End Using
        Dim sMessage As String = ""
        If ET_CheckOutput(checkFC, sMessage) Then Return True
        MsgBox(sMessage, MsgBoxStyle.OkOnly)
        Return False
    End Function

    ' The FCdetails record of an output path (folder or geodatabase location).
    Public Function ET_FCDetailsOf(ByVal sFullName As String) As FCdetails
        Dim pFCdetails As New FCdetails
        Dim sName As String = ""
        pFCdetails.fullName = sFullName
        pFCdetails.locationPath = WorkspaceTypeResolver.ET_WorkspaceOf(sFullName, sName)
        pFCdetails.className = sName
        pFCdetails.baseName = Path.GetFileNameWithoutExtension(sName)
        Select Case Path.GetExtension(pFCdetails.locationPath).ToLowerInvariant()
            Case ".gdb"
                pFCdetails.locationCategory = "File GDB"
            Case ".mdb"
                pFCdetails.locationCategory = "Personal GDB"
            Case Else
                pFCdetails.locationCategory = "Folder"
        End Select
        pFCdetails.locationWritable = Directory.Exists(pFCdetails.locationPath)
        pFCdetails.classExists = FieldConverter.ET_DatasetExists(sFullName)
        pFCdetails.classReplace = pFCdetails.classExists
        pFCdetails.classValid = FieldConverter.ET_IsValidName(sName)
        Return pFCdetails
    End Function

    Public Function ET_Data(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, checkFC, pForm)
    End Function
    Public Function ET_GetFCname(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, checkFC, pForm)
    End Function
    Public Function ET_GetFileName(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, checkFC, pForm)
    End Function
    Public Function ET_GetFileNames(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, checkFC, pForm)
    End Function
    Public Function ET_GetNewFeatureClassInfo(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, checkFC, pForm)
    End Function
    Public Function ET_SelectOutputFC(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, checkFC, pForm)
    End Function
    Public Function ET_SelectResultFC(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, checkFC, pForm)
    End Function
    Public Function ET_SetDialogProps(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, checkFC, pForm)
    End Function
    Public Function ET_ShowSaveFeatureClassDialog(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, checkFC, pForm)
    End Function
    Public Function FC_Details_1(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, checkFC, pForm)
    End Function
    Public Function GetFeatureDataSet_2(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, checkFC, pForm)
    End Function
    Public Function GetShapeFileName(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, checkFC, pForm)
    End Function
    Public Function ET_ResultLayer(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, checkFC, pForm)
    End Function
    Public Function ETS_GetOutputFC(ByVal sTitle As String, ByRef checkFC As FCdetails, ByVal pForm As Form) As Boolean
        Return ET_BrowseOutputFC(sTitle, checkFC, pForm)
    End Function

End Module
End Namespace
