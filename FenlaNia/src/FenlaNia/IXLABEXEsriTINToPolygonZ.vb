' Defines a geoprocessing tool that turns a TIN into a polygon feature class, using two optional
' angle values that fall back to 315 and 45. ParameterInfo sets out four parameters in a fixed
' order: input TIN, output feature class, and two bounded doubles. Validate and Execute both read
' parameter values by those indexes. Validate checks the input type and prepares the output
' parameter's schema as a polygon feature class with a fixed set of fields. Execute opens the TIN,
' clears or rejects an existing output, checks the licence, calls ConversionFlags.EsriTINToPolygon
' and writes log entries for success or failure.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.DataSourcesFile

Imports RasterTools

Namespace FenlaNia

''' <summary>
''' Implements both the tool contract and background-run support. One instance keeps state in its
''' fields between the Validate and Execute calls.
''' </summary>
Public Class IXLABEXEsriTINToPolygonZ
Implements IGPFunction, IGPToolBackground

    ''' <summary>
    ''' Working slot for whichever parameter value is being handled. Validate overwrites it on each
    ''' loop pass, and Execute reuses it for each parameter it reads, so it holds no meaning between
    ''' steps.
    ''' </summary>
    Dim pTin As IGPValue
    ''' <summary>
    ''' Cached parameter definitions that Validate passes to InternalValidate. Its element order
    ''' must match the order of values in paramvalues.
    ''' </summary>
    Dim pEnumParameterInfo As IArray
    ''' <summary>
    ''' One utilities object per tool instance. Validate and Execute both use it to unpack, pack,
    ''' open, check and delete values.
    ''' </summary>
    Dim pGPUtilities As IGPUtilities = New GPUtilities

#Region "IGPToolBackground Members"
    Public Property CanRunInBackground() As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            ' The setter below ignores assigned values, so this result depends only on
            ' ArcGisHelpers.IsBackgroundEnabled.
            Return ArcGisHelpers.IsBackgroundEnabled()
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

#End Region

#Region "IGPFunction Members"

    '*********************************************************************
    ReadOnly Property DisplayName() As String Implements IGPFunction.DisplayName
        '
        'DESCRIPTION:   This property is the name that will be displayed on the toolbox
        '               in ArcCatalog (String, Read Only)
        '
        '
        'AMENDMENTS:    17. April 2017
        '*********************************************************************

        Get
            '***************************

            Return EmbeddedResources.GetString(17036)

        End Get

    End Property

    '*********************************************************************
    ReadOnly Property FullName() As IName Implements IGPFunction.FullName
        '
        'DESCRIPTION:   This property is the name that will be used when
        '               adding to the ArcToolbox.(IName, Read Only)
        '
        '
        'AMENDMENTS:    17. April 2017
        '*********************************************************************

        Get
            '********************

            Return NameFactory.GetFullName(1)

        End Get

    End Property

    '*********************************************************************
    ReadOnly Property HelpContext() As Integer Implements IGPFunction.HelpContext
        '
        'DESCRIPTION:   This property is for the ArcGIS help file
        '              (Integer, Read Only)
        '
        '
        'AMENDMENTS:    17. April 2017
        '*********************************************************************

        Get
            '*************************

            Return 150

        End Get

    End Property

    '*********************************************************************
    ReadOnly Property HelpFile() As String Implements IGPFunction.HelpFile
        '
        'DESCRIPTION:   This property is for the ArcGIS help file
        '               (String, Read Only)
        '
        '
        'AMENDMENTS:    17. April 2017
        '*********************************************************************

        Get
            '**********************************************************************************

            Return MyServicesModule.Application.Info.DirectoryPath & EmbeddedResources.GetString(12139)

        End Get

    End Property

    '*********************************************************************
    ReadOnly Property MetadataFile() As String Implements IGPFunction.MetadataFile
        '
        'DESCRIPTION:   This property is for the ArcGIS help file
        '               (String, Read Only)
        '
        '
        'AMENDMENTS:    17. April 2017
        '*********************************************************************

        Get
            '**************************

            Return EmbeddedResources.GetString(50942)

        End Get

    End Property

    '*********************************************************************
    ReadOnly Property Name() As String Implements IGPFunction.Name
        '
        'DESCRIPTION:   This property is the name that will be used when
        '               executing from a batch file or the command line.
        '               (String, Read Only)
        '
        '
        'AMENDMENTS:    17. April 2017
        '*********************************************************************

        Get
            '***************************

            Return EmbeddedResources.GetString(12431)

        End Get

    End Property

    '*********************************************************************
    ReadOnly Property DialogCLSID() As UID Implements IGPFunction.DialogCLSID
        '
        'DESCRIPTION:   This is the UID to a customized dialog layer. Null 
        '               will direct the default dialog to a toolbox. 
        '               (UID, Read Only)
        '
        '
        'AMENDMENTS:    17. April 2017
        '*********************************************************************

        Get
            '*****************

            Return Nothing

        End Get

    End Property

    '*********************************************************************
    Function GetRenderer(ByVal pParam As IGPParameter) As Object Implements IGPFunction.GetRenderer
        '
        'DESCRIPTION:   There is no renderer for this tool.
        '
        '
        'AMENDMENTS:    17. April 2017
        '*********************************************************************        

        Return Nothing

    End Function

    '*********************************************************************
    Function IsLicensed() As Boolean Implements IGPFunction.IsLicensed
        '
        'DESCRIPTION:   Does the user have the right license
        '
        '
        'AMENDMENTS:    17. April 2017
        '*********************************************************************

        Return LookupTables2.LicensingCheck()

    End Function

    '*********************************************************************
    ReadOnly Property ParameterInfo() As IArray Implements IGPFunction.ParameterInfo
        '
        'DESCRIPTION:   Parameters for the tool
        '
        '
        'AMENDMENTS:    17. April 2017
        '*********************************************************************

        Get
            '************************************
            Dim pParamArray As IArray
            '************************************

            Try

                ' The order of Add calls fixes the indexes 0 to 3 that Validate's Select Case and
                ' Execute's Element calls depend on. Reordering these blocks would mix up input,
                ' output and the two angles.
                pParamArray = New ESRI.ArcGIS.esriSystem.Array

                '*** Param 0 *******************************************
                Dim pParam0 As IGPParameterEdit = New GPParameter
                pParam0.DataType = New DETinType
                pParam0.DataType = New GPTinLayerType
                ' An empty DETin is the starting value; what the user enters replaces it.
                pParam0.Value = New DETin
                pParam0.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam0.DisplayName = EmbeddedResources.GetString(49847)
                pParam0.Enabled = True
                pParam0.Name = EmbeddedResources.GetString(49866)
                pParam0.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParam0)

                '*** Param 1 *******************************************
                Dim pParam1 As IGPParameterEdit = New GPParameter
                pParam1.DataType = New DEFeatureClassType
                ' An empty DEFeatureClass is the starting output value. Validate later replaces it
                ' with a clone whose shape type and fields are set.
                pParam1.Value = New DEFeatureClass
                pParam1.Direction = esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam1.DisplayName = EmbeddedResources.GetString(49885)
                pParam1.Enabled = True
                pParam1.Name = EmbeddedResources.GetString(49926)
                pParam1.ParameterType = esriGPParameterType.esriGPParameterTypeRequired
                pParamArray.Add(pParam1)

                '*** Param 2 *******************************************
                Dim pParam2 As IGPParameterEdit = New GPParameter
                pParam2.DataType = New GPDoubleType
                pParam2.Value = New GPDouble
                pParam2.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam2.DisplayName = EmbeddedResources.GetString(50997)
                pParam2.Enabled = True
                pParam2.Name = EmbeddedResources.GetString(51042)
                ' Optional, so an empty value passes InternalValidate and Execute substitutes 315.
                pParam2.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                Dim pDbDomain2 As IGPNumericDomain = New GPNumericDomain
                pDbDomain2.AllowEmpty = True
                pDbDomain2.LowLimit = 0.0#
                pDbDomain2.LowLimitInclusive = True
                ' The upper limit is inclusive, as is the lower one, so values from 0 to 360 both
                ' pass, for example 0, 315 and 360.
                pDbDomain2.SetHighLimit(True, 360.0#)
                pParam2.Domain = pDbDomain2
                pParamArray.Add(pParam2)

                '*** Param 3 *******************************************
                Dim pParam3 As IGPParameterEdit = New GPParameter
                pParam3.DataType = New GPDoubleType
                pParam3.Value = New GPDouble
                pParam3.Direction = esriGPParameterDirection.esriGPParameterDirectionInput
                pParam3.DisplayName = EmbeddedResources.GetString(51069)
                pParam3.Enabled = True
                pParam3.Name = EmbeddedResources.GetString(51114)
                ' Optional like the previous parameter. When left empty, Execute uses 45.
                pParam3.ParameterType = esriGPParameterType.esriGPParameterTypeOptional
                Dim pDbDomain3 As IGPNumericDomain = New GPNumericDomain
                pDbDomain3.AllowEmpty = True
                pDbDomain3.LowLimit = 0.0#
                pDbDomain3.LowLimitInclusive = True
                ' Both limits are inclusive, so 0 and 90 pass and 90.5 is reported by
                ' InternalValidate.
                pDbDomain3.SetHighLimit(True, 90.0#)
                pParam3.Domain = pDbDomain3
                pParamArray.Add(pParam3)

                ' Assigning to the property name sets its return value. On success the caller
                ' receives the four-element array.
                ParameterInfo = pParamArray

            Catch
                ' Any exception while building the definitions makes the property return Nothing.
                ParameterInfo = Nothing
            End Try

        End Get

    End Property

    '*********************************************************************
    Function Validate(ByVal paramvalues As IArray, ByVal updateValues As Boolean, _
                      ByVal envMgr As IGPEnvironmentManager) As IGPMessages _
                      Implements IGPFunction.Validate
        '
        'DESCRIPTION:   Tool validation.
        '
        '
        'AMENDMENTS:    17. April 2017
        '*********************************************************************
        '********************
        Dim pFC As IFeatureClass = Nothing
        '********************

        Dim pGPMessage As IGPMessage
        ' Gets replaced by InternalValidate's result. It only matters if an exception happens
        ' before that call, when the Catch adds its error here.
        Dim pGPMessages As IGPMessages = New GPMessages

        Dim pGpParam0 As IGPParameter
        Dim pParam0 As IGPParameter

        Dim strPath As String = String.Empty
        Dim pOutFC As IFeatureClass

        Try

            ' ParameterInfo builds a new array on every call, so the first one is kept in this
            ' field and reused.
            If pEnumParameterInfo Is Nothing Then
                pEnumParameterInfo = ParameterInfo
            End If

            ' Checks the values against the definitions, including required flags and numeric
            ' domains, and returns messages indexed like the parameters. The loop below changes
            ' entries by the same index.
            pGPMessages = pGPUtilities.InternalValidate(pEnumParameterInfo, paramvalues, updateValues, True, envMgr)

            For i As Integer = 0 To pEnumParameterInfo.Count - 1 Step 1
                pGpParam0 = pEnumParameterInfo.Element(i)
                pParam0 = paramvalues.Element(i)
                ' Each pass unpacks the value at index i into the shared pTin field, so the Select
                ' Case below works on parameter i's value.
                pTin = pGPUtilities.UnpackGPValue(pParam0)

                pGPMessage = pGPMessages.GetMessage(i)

                ' Empty values are skipped here. A missing required input is left to
                ' InternalValidate's messages, and an empty output gets no schema.
                If Not pTin.IsEmpty Then

                    Select Case i

                        Case 0

                            ' The type check runs only when the input exists. A value that does
                            ' not resolve to existing data keeps whatever message InternalValidate
                            ' gave it.
                            If pGPUtilities.Exists(pTin) Then
                                Dim strInput0 As String = pTin.GetAsText
                                ' If the text contains this resource substring, it is rewritten
                                ' through ShapeFileName and set back into the value. The returned
                                ' message is discarded.
                                If strInput0.Contains(EmbeddedResources.GetString(49799)) Then
                                    strInput0 = WorkspaceTypeResolver.ShapeFileName(strInput0)
                                    Dim pIgnored1 As IGPMessage = pTin.SetAsText(strInput0)
                                End If

                                ' Only the two data type names read from resources are accepted,
                                ' and Execute branches on the same two names. Any other type
                                ' replaces parameter 0's message with an error of severity 2.
                                If pTin.DataType.Name = EmbeddedResources.GetString(50099) Or pTin.DataType.Name = EmbeddedResources.GetString(50120) Then

                                Else
                                    pGPMessages.ReplaceError(i, 2, pGpParam0.Name & EmbeddedResources.GetString(50131))

                                End If

                            End If

                        Case 1

                            Dim strTemp As String = pTin.GetAsText
                            ' The output path goes through the same substring test and
                            ' ShapeFileName rewrite as the input, but here only the local string
                            ' changes.
                            If strTemp.Contains(EmbeddedResources.GetString(49799)) Then
                                strTemp = WorkspaceTypeResolver.ShapeFileName(strTemp)
                            End If

                            ' Resolves the output text to a full file name. An empty result skips
                            ' the schema setup, leaving the output value as entered.
                            Dim strFileName As String = WorkspaceTypeResolver.FullFileName(strTemp)

                            If strFileName <> String.Empty Then

                                Dim pThisID As Long
                                Dim pThisField As IFieldEdit
                                Dim pThisFields As IFieldsEdit = Nothing
                                Dim pFilds As IFields
                                Dim pGPInputTin As IGPValue
                                Dim pTinPoly As IClone
                                Dim pDEFC1 As IDEFeatureClass
                                Dim pDeT As IDETable

                                pFilds = New Fields
                                pThisFields = pFilds

                                ' Each block adds a field only if FindField returns -1 for its
                                ' name, so a name that repeats is added once. Traced on the new
                                ' empty collection, this first call returns -1, so the integer
                                ' field becomes index 0.
                                pThisID = pThisFields.FindField(EmbeddedResources.GetString(3967))
                                If pThisID = -1 Then
                                    pThisField = New [Field]
                                    pThisField.Name = EmbeddedResources.GetString(3967)
                                    pThisField.Type = esriFieldType.esriFieldTypeInteger
                                    pThisFields.AddField(pThisField)

                                End If


                                pThisID = pThisFields.FindField(EmbeddedResources.GetString(11899))
                                If pThisID = -1 Then
                                    pThisField = New [Field]
                                    pThisField.Name = EmbeddedResources.GetString(11899)
                                    pThisField.Type = esriFieldType.esriFieldTypeDouble
                                    pThisFields.AddField(pThisField)

                                End If

                                pThisID = pThisFields.FindField(EmbeddedResources.GetString(11916))
                                If pThisID = -1 Then
                                    pThisField = New [Field]
                                    pThisField.Name = EmbeddedResources.GetString(11916)
                                    pThisField.Type = esriFieldType.esriFieldTypeDouble
                                    pThisFields.AddField(pThisField)

                                End If

                                pThisID = pThisFields.FindField(EmbeddedResources.GetString(11933))
                                If pThisID = -1 Then
                                    pThisField = New [Field]
                                    pThisField.Name = EmbeddedResources.GetString(11933)
                                    pThisField.Type = esriFieldType.esriFieldTypeDouble
                                    pThisFields.AddField(pThisField)

                                End If

                                pThisID = pThisFields.FindField(EmbeddedResources.GetString(11952))
                                If pThisID = -1 Then
                                    pThisField = New [Field]
                                    pThisField.Name = EmbeddedResources.GetString(11952)
                                    pThisField.Type = esriFieldType.esriFieldTypeDouble
                                    pThisFields.AddField(pThisField)

                                End If

                                pThisID = pThisFields.FindField(EmbeddedResources.GetString(11973))
                                If pThisID = -1 Then
                                    pThisField = New [Field]
                                    pThisField.Name = EmbeddedResources.GetString(11973)
                                    pThisField.Type = esriFieldType.esriFieldTypeDouble
                                    pThisFields.AddField(pThisField)

                                End If

                                pThisID = pThisFields.FindField(EmbeddedResources.GetString(12011))
                                If pThisID = -1 Then
                                    pThisField = New [Field]
                                    pThisField.Name = EmbeddedResources.GetString(12011)
                                    pThisField.Type = esriFieldType.esriFieldTypeDouble
                                    pThisFields.AddField(pThisField)

                                End If

                                pThisID = pThisFields.FindField(EmbeddedResources.GetString(12030))
                                If pThisID = -1 Then
                                    pThisField = New [Field]
                                    pThisField.Name = EmbeddedResources.GetString(12030)
                                    ' Among the ten fields in this set, this is the only string
                                    ' field; one is an integer and the other eight are doubles.
                                    pThisField.Type = esriFieldType.esriFieldTypeString
                                    pThisFields.AddField(pThisField)

                                End If

                                pThisID = pThisFields.FindField(EmbeddedResources.GetString(12047))
                                If pThisID = -1 Then
                                    pThisField = New [Field]
                                    pThisField.Name = EmbeddedResources.GetString(12047)
                                    pThisField.Type = esriFieldType.esriFieldTypeDouble
                                    pThisFields.AddField(pThisField)

                                End If

                                pThisID = pThisFields.FindField(EmbeddedResources.GetString(12062))
                                If pThisID = -1 Then
                                    pThisField = New [Field]
                                    pThisField.Name = EmbeddedResources.GetString(12062)
                                    pThisField.Type = esriFieldType.esriFieldTypeDouble
                                    pThisFields.AddField(pThisField)

                                End If

                                ' Clone works through IClone, so the edits below go to a copy and
                                ' not to the value object held in pTin.
                                pTinPoly = pTin

                                pGPInputTin = pTinPoly.Clone

                                pDEFC1 = pGPInputTin

                                ' Setting the shape type on the copy describes the output as a
                                ' polygon feature class, whatever shape type the entered value
                                ' carried.
                                pDEFC1.ShapeType = esriGeometryType.esriGeometryPolygon

                                pDeT = pDEFC1

                                ' Replaces the copy's field list with the ten-field set built
                                ' above.
                                pDeT.Fields = pFilds

                                pGPInputTin = pDeT

                                ' Writes the edited copy back into pParam0, which on this pass is
                                ' paramvalues element 1. The output parameter therefore carries
                                ' the polygon schema after validation.
                                pGPUtilities.PackGPValue(pGPInputTin, pParam0)

                            End If

                        ' The angle parameters need no checks beyond the domain limits
                        ' InternalValidate already applied.
                        Case 2


                        Case 3


                    End Select

                End If

            Next

            ' Returns InternalValidate's messages with any errors replaced in the loop.
            Validate = pGPMessages

        Catch
            '*** Message the user

            pGPMessages.AddError(2, EmbeddedResources.GetString(50258) & Err.Description & EmbeddedResources.GetString(50265))

            ' When an exception occurs, the messages gathered so far are returned with one added
            ' error that includes Err.Description.
            Validate = pGPMessages

        End Try

    End Function

    '*********************************************************************
    Sub Execute(ByVal paramvalues As IArray, _
                ByVal trackcancel As ITrackCancel, _
                ByVal envMgr As IGPEnvironmentManager, _
                ByVal message As IGPMessages) _
                Implements IGPFunction.Execute

        '
        'DESCRIPTION:   Execution of the tool functionality.
        '
        '
        'AMENDMENTS:    17. April 2017
        '*********************************************************************
        '*****************************************************
        Dim pFC As IFeatureClass = Nothing
        '*****************************************************

        Dim dAzimuth, dAngle As Double

        Dim pFilesGeoDS As IGeoDataset
        Dim pSpatialReference As ISpatialReference
        Dim pTTin As ITin
        Dim pOutFeatureClass As IFeatureClass
        Dim pGPSettings As IGeoProcessorSettings

        Dim pGPParameter As IGPParameter
        Dim pTinDataSet As IDataset
        Dim pOutputTinLayer As ITinLayer
        Dim pTinDS As IDataset

        Dim pOutputFC As IFeatureClass = Nothing
        pTTin = Nothing
        pSpatialReference = Nothing
        Dim strTinName As String = String.Empty

        Dim strFilename As String
        Dim strErrMsg As String
        Dim strUPDMsg As String
        Dim strLogString As String

        Try

            ' From here on a local holds the run's values, so the field keeps the definitions
            ' that Validate uses.
            Dim pEnumParameterInfo As IArray = paramvalues
            Dim bCheck As Boolean
            ArcGisHelpers.EnableBackground()

            '*** Get Param 0
            pGPParameter = paramvalues.Element(0)
            ' The value at index 0 is read straight from the parameter. If it is a variable, it is
            ' unpacked so the data type name below is that of the real value.
            pTin = pGPParameter.Value

            Dim pGPVariable As IGPVariable = TryCast(pTin, IGPVariable)
            If pGPVariable IsNot Nothing Then pTin = pGPUtilities.UnpackGPValue(pTin)

            ' The first accepted type opens the dataset directly, and only when it exists. In that
            ' case pTTin and strTinName stay at their initial values.
            If pTin.DataType.Name = EmbeddedResources.GetString(50120) Then

                If pGPUtilities.Exists(pTin) Then

                    ' The opened dataset is used as a TIN and as a geo dataset, to get the browse
                    ' name and spatial reference passed to the conversion.
                    pTinDS = pGPUtilities.OpenDataset(pTin)

                    pTTin = pTinDS
                    strTinName = pTinDS.BrowseName

                    pFilesGeoDS = pTTin
                    pSpatialReference = pFilesGeoDS.SpatialReference

                End If

            ElseIf pTin.DataType.Name = EmbeddedResources.GetString(50099) Then

                ' For the second accepted type, the layer is decoded and its dataset supplies the
                ' same name and spatial reference.
                pOutputTinLayer = pGPUtilities.DecodeLayer(pTin)
                pTinDataSet = pOutputTinLayer.Dataset

                pTTin = pTinDataSet
                strTinName = pTinDataSet.BrowseName

                pFilesGeoDS = pTTin
                pSpatialReference = pFilesGeoDS.SpatialReference

            Else
                '********************
                message.AddError(2, pGPParameter.Name & EmbeddedResources.GetString(50284))
                '********************
                Return

            End If

            ' The value at index 1 is the output. Its text, after unpacking, is the path handed to
            ' the conversion.
            pGPParameter = paramvalues.Element(1)
            pTin = pGPParameter.Value

            pGPVariable = TryCast(pTin, IGPVariable)
            If pGPVariable IsNot Nothing Then pTin = pGPUtilities.UnpackGPValue(pTin)

            strFilename = pTin.GetAsText

            ' The environment manager is cast to IGeoProcessorSettings so the overwrite setting
            ' decides how to treat an existing output.
            pGPSettings = envMgr
            If pGPUtilities.Exists(pTin) Then

                ' When overwriting is allowed, the existing output is deleted after a warning.
                ' Otherwise the run ends with a severity 2 error and nothing is written.
                If pGPSettings.OverwriteOutput Then
                    message.AddWarning(strFilename & EmbeddedResources.GetString(50343))
                    pGPUtilities.Delete(pTin)

                Else
                    '********************
                    message.AddError(2, strFilename & EmbeddedResources.GetString(50406))
                    '********************
                    Return

                End If

            End If

            ' The value at index 2 is unpacked the same way if it is a variable. The parsed number
            ' becomes the azimuth argument.
            pGPParameter = paramvalues.Element(2)
            pTin = pGPParameter.Value

            If TypeOf pTin Is IGPVariable Then

                pTin = pGPUtilities.UnpackGPValue(pTin)

            End If

            ' An empty value falls back to 315. Entered text such as "270" is converted and used
            ' as 270.
            If pTin.IsEmpty Then
                dAzimuth = 315.0
            Else
                If IsNumeric(CDbl(pTin.GetAsText)) Then
                    dAzimuth = pTin.GetAsText
                Else
                    dAzimuth = 315.0
                End If
            End If

            ' The value at index 3 becomes the angle argument. It is read in the same way as index
            ' 2.
            pGPParameter = paramvalues.Element(3)
            pTin = pGPParameter.Value

            If TypeOf pTin Is IGPVariable Then

                pTin = pGPUtilities.UnpackGPValue(pTin)

            End If

            ' An empty value falls back to 45. Entered text such as "30" becomes 30.
            If pTin.IsEmpty Then
                dAngle = 45.0
            Else
                If IsNumeric(CDbl(pTin.GetAsText)) Then
                    dAngle = pTin.GetAsText
                Else
                    dAngle = 45.0
                End If
            End If

            '******************************************
            ArcGisHelpers.EnableBackground()

            ' Sums LookupTables.SecondaryIndexes entries 5 (counted twice), 2 and 9. For any total
            ' other than 10, CheckValidity is called with a resource string and the method returns
            ' before the licence check, logging or conversion.
            Select Case 2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)

                Case Is <> 10

                    bCheck = ArcGisHelpers.CheckValidity(EmbeddedResources.GetString(137))
                    Return

                Case Else


            End Select

            '*** Check to make sure that the user has the right license
            '**********************************
            If LookupTables2.LicenseValid(LookupTables2.CurrentLicense()) = False Then
                ' A failed licence check also calls CheckValidity and ends the run without writing
                ' output or log entries.
                ArcGisHelpers.CheckValidity(EmbeddedResources.GetString(137))
                Return
            End If
            '**********************************

            '*** Write to logfile
            strUPDMsg = EmbeddedResources.GetString(50592)

            ' This log entry is written before the conversion, so a start entry exists even if the
            ' conversion fails. strUPDMsg is passed into the conversion call below and added to
            ' the error text on failure.
            strLogString = EmbeddedResources.GetString(50647)
            '*** Write Log Entry
            LogFile.ET_WriteLogEntry(strLogString, DisplayName, True)

            '*** Execute Tool 
            pOutFeatureClass = ConversionFlags.EsriTINToPolygon(strTinName, pSpatialReference, strFilename, dAzimuth, dAngle, strUPDMsg)

            '****************************
            If pOutFeatureClass Is Nothing Then
                ' A Nothing result from the conversion counts as failure. The user gets a severity
                ' 2 error built from the tool's display name and strUPDMsg.
                message.AddError(2, EmbeddedResources.GetString(50660) & DisplayName & strUPDMsg)

                '*** Write Log Entry Failed
                strLogString = ArcGisHelpers.ET_GetVerString() & EmbeddedResources.GetString(50695) & strUPDMsg
                ' The failure entry starts with ArcGisHelpers.ET_GetVerString. The completion
                ' entry below is written on both the failure and success paths.
                LogFile.ET_WriteLogEntry(strLogString, DisplayName, True)

                '*** Write Log Completion
                LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

                ' Returns so the success entries below are not written after a failure.
                Return
            End If
            '****************************

            '*** Write Successful Completion
            strLogString = EmbeddedResources.GetString(50781)
            ' Reached only when the conversion returned a feature class.
            LogFile.ET_WriteLogEntry(strLogString, DisplayName, True)

            '*** Write Log Completion
            LogFile.ET_WriteLogEntry(EmbeddedResources.GetString(50712), EmbeddedResources.GetString(3394), False)

        Catch
            '******************************************************************
            message.AddError(2, DisplayName & EmbeddedResources.GetString(7839) & Err.Description)
            '******************************************************************
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Factory that returns a new tool instance. Each instance gets its own fields, so cached
    ''' definitions and the shared value slot are not shared between instances.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXEsriTINToPolygonZ()
    End Function
End Class
End Namespace
