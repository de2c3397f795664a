' Wraps one OGR vector layer with its data source, field definition, name, geometry type and
' chosen value field. An instance is made in one of two ways. The three-argument constructor opens
' an existing file. Alternatively, the empty constructor is followed by createFromLayer or
' createFromLayerCopy, which write a new ESRI Shapefile modelled on another instance. getDataType,
' getExtent, getMaxFieldValue and addField then work on the shared handles, and finalise must come
' last because it flushes and disposes the layer and data source.
Imports System.IO
Imports OSGeo.GDAL
Imports OSGeo.OGR
Imports Hydrology

Namespace DormeRia
Public Class clsLayer
#Region "attributes"
    Protected _fileName As String = String.Empty
    Protected _hDS As DataSource = Nothing
    ''' <summary>
    ''' Holds either the first layer of _hDS or an SQL result layer that replaces it when the
    ''' constructor is given a priority field.
    ''' </summary>
    Protected _hLayer As Layer = Nothing
    Protected _featDef As FeatureDefn = Nothing
    Protected _layerName As String = String.Empty
    Protected _geometryType As wkbGeometryType = wkbGeometryType.wkbUnknown
    ''' <summary>
    ''' Set by getDataType as a side effect and cleared to empty by both create methods.
    ''' </summary>
    Protected _valueField As String = String.Empty
#End Region
#Region "constructors"
    ''' <summary>
    ''' Leaves every handle Nothing, so createFromLayer or createFromLayerCopy must run before any
    ''' method that touches the layer.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Each failure shows a message box and returns early, leaving the fields not yet reached at
    ''' their defaults; callers can only detect this by checking DataSource or hLayer for Nothing.
    ''' </summary>
    Public Sub New(ByVal sLayerIn As String, ByVal sValueField As String, ByVal sPriorityField As String)
        Dim msgRes As MsgBoxResult
        Ogr.RegisterAll()
        _fileName = sLayerIn
        ' The second argument 1 opens the source for update, so fields and features can later be
        ' written to it.
        _hDS = Ogr.Open(sLayerIn, 1)
        If _hDS Is Nothing Then
            MsgBox(clsDormeRia.ETM_LayerOpenError, MsgBoxStyle.OkOnly)
            Return
        End If

        ' Only the first layer of the source is used; any further layers are ignored.
        _hLayer = _hDS.GetLayerByIndex(0)
        If _hLayer Is Nothing Then
            MsgBox(clsDormeRia.ETM_FileOpen_NoInterpreteLayer, MsgBoxStyle.OkOnly)
            Return
        End If

        _featDef = _hLayer.GetLayerDefn
        _layerName = _hLayer.GetName
        _geometryType = _hLayer.GetGeomType
        _valueField = sValueField
        If sPriorityField <> String.Empty Then
            Dim retval As Integer = _featDef.GetFieldIndex(sPriorityField)
            If retval < 0 Then
                msgRes = MsgBox(clsDormeRia.ETM_PriorFieldNameInvalid, MsgBoxStyle.OkOnly)
                Return
            End If

            ' The layer handle is replaced by the result of an SQL query built from the layer name
            ' and the priority field, while _featDef, _layerName and _geometryType still describe
            ' the original layer.
            _hLayer = _hDS.ExecuteSQL(clsDormeRia.ETM_SQL_Order_PreZ & _layerName & clsDormeRia.ETM_SQL_Order_PoZ & sPriorityField, Nothing, "")
            If _hLayer Is Nothing Then
                msgRes = MsgBox(clsDormeRia.ETM_FileOpen_NoInterpreteLayer, MsgBoxStyle.OkOnly)
            End If
        End If
    End Sub
#End Region
#Region "properties"
    Public Property DataSource() As DataSource
        Get
            Return _hDS
        End Get
        Set(ByVal value As DataSource)
            _hDS = value
        End Set
    End Property

    Public Property hLayer() As Layer
        Get
            Return _hLayer
        End Get
        Set(ByVal value As Layer)
            _hLayer = value
        End Set
    End Property

    Public Property geometryType() As wkbGeometryType
        Get
            Return _geometryType
        End Get
        Set(ByVal value As wkbGeometryType)
            _geometryType = value
        End Set
    End Property

    Public Property valueField() As String
        Get
            Return _valueField
        End Get
        Set(ByVal value As String)
            _valueField = value
        End Set
    End Property


#End Region
    ''' <summary>
    ''' Builds an empty shapefile at sLayerName with the input's spatial reference and field list
    ''' but no features; for example "D:\out\rivers.shp" gives a layer named rivers.
    ''' </summary>
    Public Function createFromLayer(ByVal sLayerName As String, ByRef inLayer As clsLayer) As Boolean
        Dim newGeometryType As wkbGeometryType
        Dim driverName As String = "ESRI Shapefile"

        Dim driver As OSGeo.OGR.Driver
        Try
            Ogr.RegisterAll()
            Dim oSRS As OSGeo.OSR.SpatialReference = inLayer.hLayer.GetSpatialRef
            Dim geometryType As wkbGeometryType = inLayer.hLayer.GetGeomType
            ' Plain and 25D point, line and polygon types all map to their 25D form so the output
            ' carries Z; multipoint becomes multipoint 25D, and any other input type leaves
            ' newGeometryType at its default value.
            If geometryType = wkbGeometryType.wkbPoint Or geometryType = wkbGeometryType.wkbPoint25D Then
                newGeometryType = wkbGeometryType.wkbPoint25D
            ElseIf geometryType = wkbGeometryType.wkbLineString Or geometryType = wkbGeometryType.wkbLineString25D Then
                newGeometryType = wkbGeometryType.wkbLineString25D
            ElseIf geometryType = wkbGeometryType.wkbPolygon Or geometryType = wkbGeometryType.wkbPolygon25D Then
                newGeometryType = wkbGeometryType.wkbPolygon25D
            ElseIf geometryType = wkbGeometryType.wkbMultiPoint Then
                newGeometryType = wkbGeometryType.wkbMultiPoint25D
            End If
            _fileName = sLayerName
            _geometryType = newGeometryType
            driver = Ogr.GetDriverByName(driverName)
            _hDS = driver.CreateDataSource(sLayerName, Nothing)
            Dim layName As String = Path.GetFileNameWithoutExtension(sLayerName)
            _hLayer = _hDS.CreateLayer(layName, oSRS, newGeometryType, Nothing)
            _layerName = _hLayer.GetName
            Dim inLayerDefn As FeatureDefn = inLayer.hLayer.GetLayerDefn
            Dim fieldCnt As Integer = inLayerDefn.GetFieldCount
            Dim fieldDefn As FieldDefn
            ' Fields are created in the input's order, so when every CreateField succeeds the
            ' field indexes match between the two layers.
            For i As Integer = 0 To fieldCnt - 1
                fieldDefn = inLayerDefn.GetFieldDefn(i)
                _hLayer.CreateField(fieldDefn, 0)
            Next
            _featDef = _hLayer.GetLayerDefn
            _valueField = String.Empty
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Does the same as createFromLayer, then copies the input layer's features into the new layer.
    ''' </summary>
    Public Function createFromLayerCopy(ByVal sLayerName As String, ByRef inLayer As clsLayer) As Boolean
        Dim newGeometryType As wkbGeometryType
        Dim driverName As String = "ESRI Shapefile"
        Dim driver As OSGeo.OGR.Driver
        Try
            Ogr.RegisterAll()
            Dim oSRS As OSGeo.OSR.SpatialReference = inLayer.hLayer.GetSpatialRef
            Dim geometryType As wkbGeometryType = inLayer.hLayer.GetGeomType
            If geometryType = wkbGeometryType.wkbPoint Or geometryType = wkbGeometryType.wkbPoint25D Then
                newGeometryType = wkbGeometryType.wkbPoint25D
            ElseIf geometryType = wkbGeometryType.wkbLineString Or geometryType = wkbGeometryType.wkbLineString25D Then
                newGeometryType = wkbGeometryType.wkbLineString25D
            ElseIf geometryType = wkbGeometryType.wkbPolygon Or geometryType = wkbGeometryType.wkbPolygon25D Then
                newGeometryType = wkbGeometryType.wkbPolygon25D
            ElseIf geometryType = wkbGeometryType.wkbMultiPoint Then
                newGeometryType = wkbGeometryType.wkbMultiPoint25D
            End If
            _fileName = sLayerName
            _geometryType = newGeometryType
            driver = Ogr.GetDriverByName(driverName)
            _hDS = driver.CreateDataSource(sLayerName, Nothing)
            Dim layName As String = Path.GetFileNameWithoutExtension(sLayerName)
            _hLayer = _hDS.CreateLayer(layName, oSRS, newGeometryType, Nothing)
            _layerName = _hLayer.GetName
            Dim inLayerDefn As FeatureDefn = inLayer.hLayer.GetLayerDefn
            Dim fieldCnt As Integer = inLayerDefn.GetFieldCount
            Dim fieldDefn As FieldDefn
            For i As Integer = 0 To fieldCnt - 1
                fieldDefn = inLayerDefn.GetFieldDefn(i)
                Dim fieldRet As Integer = _hLayer.CreateField(fieldDefn, 0)
            Next
            _featDef = _hLayer.GetLayerDefn
            _valueField = String.Empty
            Dim featCount As Integer = inLayer.hLayer.GetFeatureCount(0)
            Dim feat As Feature

            ' Features are read with GetNextFeature from the input layer's current read position,
            ' and each is cloned before CreateFeature so the new layer receives its own copy.
            feat = inLayer.hLayer.GetNextFeature
            Do Until feat Is Nothing
                Dim fc As Integer = _hLayer.CreateFeature(feat.Clone())
                feat = inLayer.hLayer.GetNextFeature
            Loop
            ' Flushes the written features to the file before returning.
            Dim retVal As Integer = _hLayer.SyncToDisk
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function getDataType(ByVal sValueField As String) As DataType
        ' GDT_Unknown stays the result for an empty name, a polygon layer with the Z
        ' field, any field type other than integer or real, and any exception.
        Dim ret As DataType = DataType.GDT_Unknown
        Try
            ' The requested name is stored even when it later proves invalid.
            _valueField = sValueField
            If sValueField = String.Empty Then
                LogWriter.ETR_WriteLogEntry(clsDormeRia.ETM_Error_General, clsDormeRia.ETM_Err_WrongFieldName, False)
            ElseIf sValueField = clsDormeRia.ETM_ValueField_Z Then
                If _geometryType = wkbGeometryType.wkbPolygon Or geometryType = wkbGeometryType.wkbPolygon25D Then
                    LogWriter.ETR_WriteLogEntry(clsDormeRia.ETM_Error_General, clsDormeRia.ETM_Err_WrongFieldName, False)
                Else
                    ret = DataType.GDT_Float32
                End If
            Else
                Dim retVal As Integer = _featDef.GetFieldIndex(sValueField)
                If retVal < 0 Then
                    LogWriter.ETR_WriteLogEntry(clsDormeRia.ETM_Error_General, clsDormeRia.ETM_Err_WrongFieldName, False)
                End If

                Dim fld As FieldDefn = _featDef.GetFieldDefn(retVal)
                Dim fldType As FieldType = fld.GetFieldType
                If fldType = FieldType.OFTInteger Then

                    Dim maxVal As Integer
                    ' The largest and smallest values come from two SQL queries on the stored
                    ' layer name. Each result feature is disposed and each result layer released
                    ' before the next step.
                    Dim tmpLayer As Layer = _hDS.ExecuteSQL(clsDormeRia.ETM_SQL_getMaxVal & sValueField & clsDormeRia.ETM_SQL_FormExpr_Layername & _layerName, Nothing, "")
                    Dim feat As Feature = tmpLayer.GetNextFeature
                    maxVal = feat.GetFieldAsInteger(0)
                    feat.Dispose()
                    _hDS.ReleaseResultSet(tmpLayer)
                    tmpLayer.Dispose()

                    Dim minVal As Integer
                    Dim minLayer As Layer = _hDS.ExecuteSQL(clsDormeRia.ETM_SQL_getMinVal & sValueField & clsDormeRia.ETM_SQL_FormExpr_Layername & _layerName, Nothing, "")
                    Dim minFeat As Feature = minLayer.GetNextFeature
                    minVal = minFeat.GetFieldAsInteger(0)
                    minFeat.Dispose()
                    _hDS.ReleaseResultSet(minLayer)
                    minLayer.Dispose()

                    ' Both bounds are strict: max 1000 with min -5 gives Int16, while a max of
                    ' 32767 or a min of -32768 gives Int32.
                    If maxVal < Int16.MaxValue And minVal > Int16.MinValue Then
                        ret = DataType.GDT_Int16
                    Else
                        ret = DataType.GDT_Int32
                    End If
                ElseIf fldType = FieldType.OFTReal Then
                    ret = DataType.GDT_Float32
                End If
            End If

            Return ret
        Catch ex As Exception
            Return 0
        End Try
    End Function


    'returns the extent of the layer as a clsExtent
    Public Function getExtent() As clsExtent
        Dim env As Envelope
        Try
            env = New Envelope
            ' Asks OGR for the layer bounds with force set to 0. The returned code is not checked,
            ' and the envelope is passed to clsExtent in the order MinX, MaxX, MinY, MaxY.
            Dim Res As Integer = _hLayer.GetExtent(env, 0)
            Dim feat As New clsExtent(env.MinX, env.MaxX, env.MinY, env.MaxY)
            Return feat
        Catch ex As Exception
            ' Nothing is the only failure signal callers get.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns False when a field of that name already exists or an exception occurs, and True
    ''' otherwise, whatever CreateField reports.
    ''' </summary>
    Public Function addField(ByVal fieldName As String, ByVal fldType As FieldType) As Boolean
        Try
            Dim fd As New FieldDefn(fieldName, fldType)
            Dim layerDefn As FeatureDefn = _hLayer.GetLayerDefn()
            Dim iField As Integer = layerDefn.GetFieldIndex(fieldName)
            If iField >= 0 Then
                Return False
            End If
            Dim retVal As Integer = _hLayer.CreateField(fd, 0)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Int32.MinValue serves as the error value and is also what a layer with no features returns.
    ''' </summary>
    Public Function getMaxFieldValue(ByVal fieldName As String) As Integer
        Dim retVal As Integer = Int32.MinValue
        Try
            Dim featdef As FeatureDefn = _hLayer.GetLayerDefn()
            Dim idx As Integer = featdef.GetFieldIndex(fieldName)
            If idx < 0 Then
                LogWriter.ETR_WriteLogEntry(clsDormeRia.ETM_Error_General, clsDormeRia.ETM_FieldIndexError, False)
                Return Int32.MinValue
            End If
            Dim fd As FieldDefn = _featDef.GetFieldDefn(idx)
            Dim fType As FieldType = fd.GetFieldType
            If fType <> FieldType.OFTInteger Then
                LogWriter.ETR_WriteLogEntry(clsDormeRia.ETM_Panic_WrongFieldType, clsDormeRia.ETM_FieldIndexError, False)
                Return Int32.MinValue
            End If
            Dim testVal As Integer

            ' Rewinding makes the scan start at the first feature even after earlier reads on this
            ' layer.
            _hLayer.ResetReading()
            Dim feat As Feature = _hLayer.GetNextFeature
            Do Until feat Is Nothing
                testVal = feat.GetFieldAsInteger(idx)
                ' The running maximum keeps the largest value seen; field values 3, 7 and 5 give
                ' 7.
                retVal = Math.Max(retVal, testVal)
                feat = _hLayer.GetNextFeature
            Loop
            Return retVal
        Catch ex As Exception
            Return Int32.MinValue
        End Try
    End Function

    ''' <summary>
    ''' Flushes the layer, then disposes it before its data source, after which no other method can
    ''' use this instance. With no declared return type, the Boolean comes back as Object.
    ''' </summary>
    Public Function finalise()
        Try
            Dim retval As Integer = _hLayer.SyncToDisk
            _hLayer.Dispose()
            _hDS.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


End Class
End Namespace
