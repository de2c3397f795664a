' Builds renamed copies of a field set for two target layouts, and reads the path of a feature
' class's workspace. Both converters first ask ExistingDbfFieldNames for names keyed by field
' index from the table named by sOutFName. Those names replace the originals only if
' bOverwriteGPValues is True after that call, since the flag starts False. Each kept field is
' cloned, the clone is renamed, and the old-to-new name pair is recorded in the caller's fieldDic.
' On any exception, both converters log the error and return Nothing.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem

Namespace RasterTools
Module FieldConverter

    ''' <summary>
    ''' Returns the workspace PathName. A null feature class, one that cannot be treated as a
    ''' dataset, or any other failure lands in the Catch and yields an empty string.
    ''' </summary>
    Function ET_WSNameAsString(ByVal pFC As IFeatureClass) As String
        Try
            Dim pDS As IDataset = pFC
            Dim pWS As IWorkspace = pDS.Workspace

            ET_WSNameAsString = pWS.PathName
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Keeps every field at its original index, so the result has the same count and order as
    ''' pFields. Only the names change, through the optional table name and the resource-string
    ''' replacement.
    ''' </summary>
    Function ET_ConvertToPGDBFields(ByVal pFields As IFields, ByRef fieldDic As Dictionary(Of String, String), ByVal sOutFName As String) As IFields
        Dim bOverwriteGPValues As Boolean = False
        Try
            'Nutzt die Dictionary um die Feldnamen aus der Dbase-Tabelle zu übernehmen
            'Dazu wird aufgrund des Feldindexes die Zuordnung zur GP-Tabelle hergestellt
            Dim dicFieldsDbf As Dictionary(Of Integer, String) = ExistingDbfFieldNames(sOutFName, pFields, bOverwriteGPValues)

            Dim newFields As IFields = New Fields
            Dim newFieldsEdit As IFieldsEdit = newFields
            ' The count is fixed first so each clone can be written straight to its slot with
            ' Field_2(i).
            newFieldsEdit.FieldCount = pFields.FieldCount

            Dim names As New List(Of String)
            For i As Integer = 0 To pFields.FieldCount - 1
                Dim fld As IField = pFields.Field(i)
                Dim fieldname_neu As String
                Dim fieldname_alt As String = fld.Name

                ' A table name is used only when the flag is set and that index has an entry;
                ' otherwise the source name stays.
                If bOverwriteGPValues Then
                    If dicFieldsDbf.ContainsKey(i) Then
                        fieldname_neu = dicFieldsDbf.Item(i)
                    Else
                        fieldname_neu = fieldname_alt
                    End If
                Else
                    fieldname_neu = fieldname_alt
                End If

                Dim fieldname As String = fieldname_neu

                'if field name is like esrioid or has another special character
                Dim occurance As Integer = InStr(fieldname, EmbeddedResources.aex(3758))
                If occurance <> 0 Then
                    fieldname = Replace(fieldname, EmbeddedResources.aex(3758), EmbeddedResources.aex(3691))
                End If

                If Not names.Contains(fieldname) Then
                    names.Add(fieldname)
                End If
                ' fieldDic comes in ByRef and may already hold keys; an existing key keeps its
                ' earlier mapping instead of raising an error.
                If Not fieldDic.ContainsKey(fieldname_alt) Then
                    fieldDic.Add(fieldname_alt, fieldname)
                End If

                ' Cloning leaves pFields untouched, so renaming through IFieldEdit.Name_2 affects
                ' only the copy.
                Dim clonedField As IClone = fld
                Dim newField As IField = DirectCast(clonedField.Clone(), IField)
                Dim newFieldEdit As IFieldEdit = newField
                newFieldEdit.Name_2 = fieldname

                'Add the new field to the IFields object
                newFieldsEdit.Field_2(i) = newField
            Next
            Dim irgendwasUID As New ESRI.ArcGIS.esriSystem.UID
            irgendwasUID.Generate()
            Return newFields
        Catch ex As Exception
            ' Logs the error text plus the version string. Returning Nothing means callers must
            ' check the result before using it.
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString(), EmbeddedResources.aex(4442), False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Produces dBASE-style fields. Raster, blob, GUID and GlobalID fields are dropped, names are
    ''' cut to at most 10 characters, clashes get numeric suffixes, and the kept fields are packed
    ''' into consecutive indices.
    ''' </summary>
    Function ET_ConvertToDbfFields(ByVal pFields As IFields, ByRef fieldDic As Dictionary(Of String, String), ByVal sOutFName As String) As IFields
        Dim bOverwriteGPValues As Boolean = False
        Dim numFields As Integer = 0
        Dim i As Integer
        Dim tempField As IField
        Try
            'Nutzt die Dictionary um die Feldnamen aus der Dbase-Tabelle zu übernehmen
            'Dazu wird aufgrund des Feldindexes die Zuordnung zur GP-Tabelle hergestellt
            Dim dicFieldsDbf As Dictionary(Of Integer, String) = ExistingDbfFieldNames(sOutFName, pFields, bOverwriteGPValues)

            Dim newFields As IFields = New Fields
            Dim newFieldsEdit As IFieldsEdit = newFields
            'determine number of dBASE fields to exclude rasters, blobs and GUIDs
            For i = 0 To pFields.FieldCount - 1
                tempField = pFields.Field(i)
                ' This type test must match the one in the second loop exactly, or the preset
                ' FieldCount would not equal the number of slots actually filled.
                If (tempField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeRaster) And (tempField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeBlob) And (tempField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGUID) And (tempField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGlobalID) Then
                    numFields = numFields + 1
                End If
            Next
            newFieldsEdit.FieldCount = numFields

            Dim names As New List(Of String)
            ' numFields now serves as the next write index. For example, if fields 0 and 2 are
            ' kept and field 1 is a blob, they land in slots 0 and 1.
            numFields = 0


            For i = 0 To pFields.FieldCount - 1
                tempField = pFields.Field(i)
                If (tempField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeRaster) And (tempField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeBlob) And (tempField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGUID) And (tempField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGlobalID) Then
                    Dim fld As IField = pFields.Field(i)
                    Dim fieldname_neu As String
                    Dim fieldname_alt As String = fld.Name

                    If bOverwriteGPValues Then
                        If dicFieldsDbf.ContainsKey(i) Then
                            fieldname_neu = dicFieldsDbf.Item(i)
                        Else
                            fieldname_neu = fieldname_alt
                        End If
                    Else
                        fieldname_neu = fieldname_alt
                    End If

                    Dim fieldname As String = fieldname_neu
                    Dim tempFieldname1 As String

                    'shorten if field name longer than 10 characters
                    If Len(fieldname) > 10 Then
                        Dim countName As Integer
                        ' Truncation can merge names: Population2010 and Population2020 both
                        ' become Population.
                        tempFieldname1 = Strings.Left(fieldname, 10)
                        'if field name is like esrioid drop the leading 'e'
                        Dim occurance As Integer = InStr(tempFieldname1, EmbeddedResources.aex(3758))
                        If occurance <> 0 Then
                            tempFieldname1 = Replace(tempFieldname1, EmbeddedResources.aex(3758), EmbeddedResources.aex(3691))
                        End If
                        If names.Contains(tempFieldname1) Then
                            countName = 1
                            ' A clash is resolved with the first 8 characters of the untruncated,
                            ' unreplaced name plus a counter starting at 1, so the second
                            ' Population becomes Populati1. The counter stops before 99, which
                            ' keeps the result within 10 characters; after 98 tries, the last
                            ' candidate is used even if it is taken.
                            While (names.Contains(tempFieldname1)) And (countName < 99)
                                tempFieldname1 = Strings.Left(fieldname, 8) & countName
                                countName = countName + 1
                            End While
                        End If
                        names.Add(tempFieldname1)
                        ' Add raises an error if fieldDic already holds this source name, which
                        ' sends the whole call to the Catch and returns Nothing.
                        fieldDic.Add(fieldname_alt, tempFieldname1)
                    Else
                        ' Short names skip truncation but still get the replacement and the same
                        ' clash handling, so ID appearing twice becomes ID and ID1.
                        tempFieldname1 = fieldname
                        'if field name is like esrioid drop the leading 'e'
                        Dim occurance As Integer = InStr(tempFieldname1, EmbeddedResources.aex(3758))
                        If occurance <> 0 Then
                            tempFieldname1 = Replace(tempFieldname1, EmbeddedResources.aex(3758), EmbeddedResources.aex(3691))
                        End If
                        Dim countName As Integer
                        If names.Contains(tempFieldname1) Then
                            countName = 1
                            While (names.Contains(tempFieldname1)) And (countName < 99)
                                tempFieldname1 = Strings.Left(fieldname, 8) & countName
                                countName = countName + 1
                            End While
                        End If
                        names.Add(tempFieldname1)
                        fieldDic.Add(fieldname_alt, tempFieldname1)
                    End If

                    Dim clonedField As IClone = fld
                    Dim newField As IField = DirectCast(clonedField.Clone(), IField)
                    Dim newFieldEdit As IFieldEdit = newField
                    newFieldEdit.Name_2 = tempFieldname1

                    'Add the new field to the IFields object
                    newFieldsEdit.Field_2(numFields) = newField
                    ' Advances only for kept fields, so it ends equal to the count set before the
                    ' loop.
                    numFields = numFields + 1
                End If
            Next
            Dim irgendwasUID As New ESRI.ArcGIS.esriSystem.UID
            irgendwasUID.Generate()
            Return newFields
        Catch ex As Exception
            ' Same failure path as the PGDB converter, logged with its own resource string.
            LogFile.ET_WriteLogEntry(Err.Description & ArcGisHelpers.ET_GetVerString(), EmbeddedResources.aex(4487), False)
            Return Nothing
        End Try
    End Function


End Module
End Namespace
