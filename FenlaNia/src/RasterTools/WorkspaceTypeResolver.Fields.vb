' Output field schemas for the geoprocessing validation, field adding and dataset deleting.
Imports ESRI.ArcGIS.Geodatabase

Namespace RasterTools
Partial Module WorkspaceTypeResolver

#Region "Output schemas"
    ' The validation code hands a clone of the input fields to one helper per output kind; the helper
    ' returns them fitted to that kind (Nothing when the conversion fails, and the clone is kept).
    ' Shapefile output: dBASE names of at most 10 characters, no raster, blob or GUID fields.
    Private Function ForShapefile(ByVal pFields As IFields) As IFields
        Return FieldConverter.ET_ConvertToDbfFields(pFields, New Dictionary(Of String, String), "")
    End Function
    ' Geodatabase output: names cleaned for the geodatabase, all fields kept.
    Private Function ForGeodatabase(ByVal pFields As IFields) As IFields
        Return FieldConverter.ET_ConvertToPGDBFields(pFields, New Dictionary(Of String, String), "")
    End Function
    ' The first nCount fields of the list.
    Private Function FirstFields(ByVal pFields As IFields, ByVal nCount As Integer) As IFields
        Dim pOut As IFieldsEdit = New Fields
        For i As Integer = 0 To Math.Min(nCount, pFields.FieldCount) - 1
            pOut.AddField(pFields.Field(i))
        Next
        Return CType(pOut, IFields)
    End Function

    ' Kinds named by the helper.
    Public Function PrepareFieldsForShapefile(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function GetShapefileFields(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function addZFields(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function PrepareFieldsForGeodatabase(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function ConvertFieldsForGeodatabase(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function GetGeodatabaseFields(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function addZField(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function SetMemoryOutputFields(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function SetOutputFields(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function

    ' "Use the current (default) output field list and remove the undefined fields (>20)";
    ' the extra-fields choice keeps 35.
    Public Function ET_GetSimpleOutFieldsList(ByVal pFields As IFields) As IFields
        Return FirstFields(pFields, 20)
    End Function
    Public Function ET_GetExtraOutFieldsList(ByVal pFields As IFields) As IFields
        Return FirstFields(pFields, 35)
    End Function

    ' First branch of the validation (token 2614, folder output).
    Public Function AddNormalsField(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function AddTextField(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function AddStringField(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function AdjustFields(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function AsFields(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function CheckTinFields(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function ConvertFields(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function ConvertFieldsForFirstType(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function CreateETSplitPolyLineFCFieldsV10(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function CreateOutputFields2(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function CreatePolygonFields(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function CreateTemplateFields(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function ET_AddVolFieldsAsNoneZInFieldsAsIFields(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function ET_ESRI_TIN_Visibility_ValidateFieldDefs(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function ET_GP_Field_Required_Double(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function GetArchitecturalSymbolFieldList(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function GetContourFields(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function MajorityString(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function sf(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function
    Public Function Utils_SetFields2D(ByVal pFields As IFields) As IFields
        Return ForShapefile(pFields)
    End Function

    ' Second branch (token 2724, geodatabase output).
    Public Function AddControlPointsField(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function AddDoubleField(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function AddFeatureCodeFieldsToFields(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function AdjustFieldsChecked(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function AsFieldsEdge(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function CheckPoFields(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function ConvertFieldsForSecondType(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function CreateFenlaNiaSPLitPolyLineFCFields(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function CreateOutputFields3(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function CreatePolygonFieldsModified(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function ET_AddVolFieldsAsIFields(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function ET_ESRI_TIN_Visibility_ValidateFieldDefIDOnly(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function ET_GP_Field_Required_Integer(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function GetSnapshotContourFields(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function LoadWorkspaceDefaultFields(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function MinorityString(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function sp(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
    Public Function Utils_SetFields3D(ByVal pFields As IFields) As IFields
        Return ForGeodatabase(pFields)
    End Function
#End Region

#Region "Fields and datasets"
    ' Type names used by the callers ("Double", "Text", "Integer", ...); anything else is Double.
    Friend Function ET_FieldTypeOf(ByVal sType As String) As esriFieldType
        Select Case UCase(Trim(sType))
            Case "TEXT", "STRING"
                Return esriFieldType.esriFieldTypeString
            Case "LONG", "INTEGER", "LONG INTEGER"
                Return esriFieldType.esriFieldTypeInteger
            Case "SHORT", "SHORT INTEGER", "SMALLINTEGER"
                Return esriFieldType.esriFieldTypeSmallInteger
            Case "FLOAT", "SINGLE"
                Return esriFieldType.esriFieldTypeSingle
            Case "DATE"
                Return esriFieldType.esriFieldTypeDate
            Case Else
                Return esriFieldType.esriFieldTypeDouble
        End Select
    End Function

    ' Adds a field of the given type, width and decimals unless the class already has it. The
    ' default text and the last argument are not used by the field definition.
    Public Function ET_AddField(ByVal pFC As IFeatureClass, ByVal sName As String, ByVal sType As String, _
                                ByVal lLength As Integer, ByVal lPrecision As Integer, ByVal sDefault As String, ByVal lFlag As Integer) As Boolean
        Try
            If pFC Is Nothing OrElse String.IsNullOrEmpty(sName) Then Return False
            If pFC.FindField(sName) >= 0 Then Return True
            Dim pField As IFieldEdit = New Field
            pField.Name_2 = sName
            pField.Type_2 = ET_FieldTypeOf(sType)
            If lLength > 0 Then
                pField.Length_2 = lLength
                pField.Precision_2 = lLength
            End If
            pField.Scale_2 = lPrecision
            pFC.AddField(CType(pField, IField))
            Return True
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ET_AddField " & sName, False)
            Return False
        End Try
    End Function
    Public Function AddField(ByVal pFC As IFeatureClass, ByVal sName As String, ByVal sType As String, _
                             ByVal lLength As Integer, ByVal lPrecision As Integer, ByVal sDefault As String, ByVal lFlag As Integer) As Boolean
        Return ET_AddField(pFC, sName, sType, lLength, lPrecision, sDefault, lFlag)
    End Function

    ' Deletes a (temporary) feature class; Nothing or an undeletable class gives False.
    Public Function ET_DeleteFC(ByVal pFC As IFeatureClass) As Boolean
        Try
            Dim pDS As IDataset = CType(pFC, IDataset)
            If pDS Is Nothing OrElse Not pDS.CanDelete Then Return False
            pDS.Delete()
            Return True
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ET_DeleteFC", False)
            Return False
        End Try
    End Function
    Public Function ET_DelFC(ByVal pFC As IFeatureClass) As Boolean
        Return ET_DeleteFC(pFC)
    End Function
    Public Function ET_DeleteShapeFile(ByVal pFC As IFeatureClass) As Boolean
        Return ET_DeleteFC(pFC)
    End Function
#End Region

End Module
End Namespace
