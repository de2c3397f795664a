' Defines a geoprocessing tool that turns a polygon or line feature layer into a new z-aware
' polygon feature class, driven by a height field and two optional slope values. ParameterInfo
' declares five parameters in a fixed order. Validate caches that list, runs the framework's
' standard checks, then rewrites the output parameter as a polygon, Z-enabled feature-class
' description whose fields come from the input layer. Execute reads the same five parameters by
' position, handles an existing output, fills slope defaults, passes licence gates and hands
' everything to ConversionFlags.ET_CreatePolygonTIN, writing log entries around the call. The
' shared inputValue field is overwritten at each parameter step in both Validate and Execute.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geometry
Imports RasterTools


Namespace FenlaNia
''' <summary>
''' Parameters are addressed only by index (0 to 4) in Validate and Execute, so reordering or
''' inserting entries in ParameterInfo requires matching changes in both methods.
''' </summary>
Public Class IXLABEXBuildPolygonZTIN
    Implements ESRI.ArcGIS.Geoprocessing.IGPFunction
    Implements ESRI.ArcGIS.Geoprocessing.IGPToolBackground
    ''' <summary>
    ''' Scratch holder for the unpacked value of whichever parameter is being handled; after any
    ''' call it holds the last parameter read, not a stable input.
    ''' </summary>
    Private inputValue As ESRI.ArcGIS.Geodatabase.IGPValue
    ''' <summary>
    ''' Filled from ParameterInfo on the first Validate call and reused afterwards; Execute declares
    ''' a local of the same name and does not read this field.
    ''' </summary>
    Private parameterInfoes As ESRI.ArcGIS.esriSystem.IArray
    ''' <summary>
    ''' One GPUtilities instance is used for every unpack, pack, existence check, delete and decode
    ''' in this class.
    ''' </summary>
    Private pUtil As ESRI.ArcGIS.Geoprocessing.GPUtilities = New ESRI.ArcGIS.Geoprocessing.GPUtilitiesClass

    ''' <summary>
    ''' The getter defers to ArcGisHelpers.ET_Background and the setter discards the assigned value,
    ''' so callers cannot switch background support on or off.
    ''' </summary>
    Public Property CanRunInBackground As Boolean Implements IGPToolBackground.CanRunInBackground
        Get
            Return ArcGisHelpers.ET_Background()
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Private ReadOnly Property DisplayName() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DisplayName
        Get
            Return "Build Polygon ZTIN"
        End Get
    End Property

    Private ReadOnly Property FullName() As ESRI.ArcGIS.esriSystem.IName Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.FullName
        Get
            Dim index As Integer = 0
            ' The name object comes from NameFactory.MakeFullName with index 0 rather than being
            ' built in this class.
            Return NameFactory.MakeFullName(index)
        End Get
    End Property

    Private ReadOnly Property HelpContext() As Integer Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpContext
        Get
            Return 120
        End Get
    End Property

    Private ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.HelpFile
        Get
            ' Resolving against the application directory finds the help file beside the assembly
            ' whatever the current working directory is.
            Return System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ralbeNixTools.chm")
        End Get
    End Property

    Private ReadOnly Property MetadataFile() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.MetadataFile
        Get
            Return "Build_Polygon_ZTIN_metadata.xml"
        End Get
    End Property

    Private ReadOnly Property Name() As String Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Name
        Get
            Return "ETSBuildPolygonZTIN"
        End Get
    End Property

    Private ReadOnly Property DialogCLSID() As ESRI.ArcGIS.esriSystem.UID Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.DialogCLSID
        Get
            ' Returning Nothing leaves the geoprocessing framework to build its default dialog
            ' from ParameterInfo.
            Return Nothing
        End Get

    End Property

    Private Function GetRenderer(ByVal pParam As ESRI.ArcGIS.Geoprocessing.IGPParameter) As Object Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.GetRenderer
        '   Optionally supply a renderer to symbolize the output

        Return Nothing
    End Function


    Private Function IsLicensed() As Boolean Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.IsLicensed
        '   Set to display the tool if the extension is checked-out
        Return LookupTables2.ET_LicenseCheckOutSurface()
    End Function

    ''' <summary>
    ''' A new array and new parameter objects are built on every read; only Validate caches the
    ''' result. If any step throws, the property returns Nothing, and Validate's loop over Count
    ''' then fails into its own Catch.
    ''' </summary>
    Private ReadOnly Property ParameterInfo() As ESRI.ArcGIS.esriSystem.IArray Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.ParameterInfo
        Get
            '   This function returns the interface ESRI.ArcGIS.esriSystem.IArray through the function name.  On this array
            ' of interfaces you will place all of the parameters that the user will provide as input to your geoprocessing
            ' function.

            Dim [paramArray] As ESRI.ArcGIS.esriSystem.IArray
            Dim pParam As ESRI.ArcGIS.Geoprocessing.IGPParameterEdit

            Dim pUID As UID = New UID()

            Try

                ' This class id is attached to the height-field parameter as its ControlCLSID, so
                ' that parameter is edited through that control rather than the default one.
                pUID.Value = "{E2C412CD-FB36-4EA2-9F22-0EA49C321DC9}"


                '   Initialize parameters as an IArray, cast it to ParamArray
                [paramArray] = New ESRI.ArcGIS.esriSystem.Array

                '   Initialize the parameters 
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameter


                'Polygon/Map feature layer
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayerType
                ' Starting from an empty layer value keeps IsEmpty true in Validate until the user
                ' picks a layer, so case 0 does nothing before then.
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPFeatureLayer
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Polygon/Map Line Feature Layer"
                ' The height-field parameter depends on this exact name through AddDependency, so
                ' renaming it requires updating that call too.
                pParam.Name = "in_feature_class"
                pParam.Enabled = True
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(pParam) 'Parameter #  0

                'Output polygon INTIN
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameter
                ' A DEFeatureClass value is a description that Validate can clone and edit as
                ' IDEFeatureClass before anything is created on disk.
                pParam.DataType = New ESRI.ArcGIS.Geodatabase.DEFeatureClassType
                pParam.Value = New ESRI.ArcGIS.Geodatabase.DEFeatureClass
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionOutput
                pParam.DisplayName = "Output Polygon Feature Class"
                pParam.Enabled = True
                pParam.Name = "out_polyFC"
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                [paramArray].Add(pParam) 'Parameter #  1

                'Polygon Height Field Param #2
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameter
                pParam.DataType = New ESRI.ArcGIS.Geodatabase.FieldType
                ' Geometry is accepted alongside the four numeric types; Execute handles the
                ' IntinSetZ text as a separate case that requires a z-aware input.
                Dim pFldDom As ESRI.ArcGIS.Geoprocessing.IGPFieldDomain = New ESRI.ArcGIS.Geoprocessing.GPFieldDomain
                pFldDom.AddType(esriFieldType.esriFieldTypeSmallInteger)
                pFldDom.AddType(esriFieldType.esriFieldTypeInteger)
                pFldDom.AddType(esriFieldType.esriFieldTypeSingle)
                pFldDom.AddType(esriFieldType.esriFieldTypeDouble)
                pFldDom.AddType(esriFieldType.esriFieldTypeGeometry)
                pParam.Domain = pFldDom
                pParam.Value = New ESRI.ArcGIS.Geodatabase.Field
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Height Field (Line or Polygon ZTIN Elevations)"
                pParam.Enabled = True
                ' The dependency on parameter 0 makes the field list come from the chosen input
                ' layer.
                pParam.AddDependency("in_feature_class")
                pParam.Name = "Polygon_Height_Field"
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeRequired
                pParam.ControlCLSID = pUID
                [paramArray].Add(pParam) ' Parameter #  2

                'Slope field Side_Slope_Field Param #3
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameter
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPDoubleType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPDouble
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Slope Field Value"
                pParam.Enabled = True
                pParam.Name = "Side_Slope_Field"
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                ' Both limits are inclusive and empty is allowed: 0 and 360 pass, 400 is rejected
                ' during validation, and an empty value later becomes 315 in Execute.
                Dim pNumDom As ESRI.ArcGIS.Geoprocessing.IGPNumericDomain = New ESRI.ArcGIS.Geoprocessing.GPNumericDomain
                pNumDom.AllowEmpty = True
                pNumDom.LowLimit = 0
                pNumDom.LowLimitInclusive = True
                pNumDom.SetHighLimit(True, 360)
                pParam.Domain = pNumDom
                [paramArray].Add(pParam) ' Parameter #  3

                'Side_Slope_Angle Param #4
                pParam = New ESRI.ArcGIS.Geoprocessing.GPParameter
                pParam.DataType = New ESRI.ArcGIS.Geoprocessing.GPDoubleType
                pParam.Value = New ESRI.ArcGIS.Geoprocessing.GPDouble
                pParam.Direction = ESRI.ArcGIS.Geoprocessing.esriGPParameterDirection.esriGPParameterDirectionInput
                pParam.DisplayName = "Slope Angle Value"
                pParam.Enabled = True
                pParam.Name = "Side_Slope_Angle"
                pParam.ParameterType = ESRI.ArcGIS.Geoprocessing.esriGPParameterType.esriGPParameterTypeOptional
                ' Same pattern as the slope-field domain but capped at 90 inclusive; an empty
                ' value becomes 45 in Execute.
                Dim pNumDom2 As ESRI.ArcGIS.Geoprocessing.IGPNumericDomain = New ESRI.ArcGIS.Geoprocessing.GPNumericDomain
                pNumDom2.AllowEmpty = True
                pNumDom2.LowLimit = 0
                pNumDom2.LowLimitInclusive = True
                pNumDom2.SetHighLimit(True, 90)
                pParam.Domain = pNumDom2
                [paramArray].Add(pParam) ' Parameter #  4

                '   Set the return value
                Return [paramArray]

            Catch
                '   Error during GP Function initialization... Setting return value to Nothing
                Return Nothing

            End Try

        End Get
    End Property


    ''' <summary>
    ''' Standard checks run first, then custom handling for parameters 0 and 1 only; the returned
    ''' messages are indexed by parameter position, which is why errors are replaced at index i.
    ''' </summary>
    Private Function Validate(paramvalues As ESRI.ArcGIS.esriSystem.IArray, updateValues As Boolean, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager) As ESRI.ArcGIS.Geodatabase.IGPMessages Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Validate

        Dim pSendGPMessages As ESRI.ArcGIS.Geodatabase.IGPMessages = New ESRI.ArcGIS.Geodatabase.GPMessages
        Try

            '   Set the parameter info if it has not been set yet
            If parameterInfoes Is Nothing Then
                ' Lazy initialisation; if ParameterInfo returned Nothing, the Count read below
                ' throws and the Catch reports the failure.
                parameterInfoes = Me.ParameterInfo
            End If


            ' This replaces the empty message set created above; custom checks below only
            ' overwrite individual entries of it.
            pSendGPMessages = pUtil.InternalValidate(Me.parameterInfoes, paramvalues, updateValues, True, envMgr)


            Dim paramvalue As ESRI.ArcGIS.Geoprocessing.IGPParameter
            Dim gpParameter As ESRI.ArcGIS.Geoprocessing.IGPParameter
            Dim gpEditParam As ESRI.ArcGIS.Geodatabase.IGPMessage
            Dim ETmsg As String = String.Empty
            Dim strTemp As String
            Dim strFieldNames As String
            Dim strTest As String
            Dim pIClone As ESRI.ArcGIS.esriSystem.IClone
            Dim pTable As ESRI.ArcGIS.Geodatabase.IDETable
            Dim pFields As ESRI.ArcGIS.Geodatabase.IFieldsEdit
            Dim pFieldsOut As ESRI.ArcGIS.Geodatabase.IFields
            Dim pFieldsClone As ESRI.ArcGIS.Geodatabase.IFieldsEdit
            Dim pDEFCEdit As ESRI.ArcGIS.Geodatabase.IDEFeatureClass
            Dim pClone As ESRI.ArcGIS.Geodatabase.IGPValue
            Dim pDEClone As ESRI.ArcGIS.Geodatabase.IDEFeatureClass
            Dim pDEFC As ESRI.ArcGIS.Geodatabase.IGPValue
            Dim paramFC As ESRI.ArcGIS.Geoprocessing.IGPParameter
            Dim bFlag As Boolean

            ' Infos and values are walked in step, so paramvalues must hold at least as many
            ' elements as the parameter list (five).
            For i As Integer = 0 To parameterInfoes.Count - 1
                gpParameter = parameterInfoes.Element(i)
                paramvalue = paramvalues.Element(i)
                inputValue = pUtil.UnpackGPValue(paramvalue)
                gpEditParam = pSendGPMessages.GetMessage(i)
                ' Empty values are skipped entirely, so nothing is rewritten until the user has
                ' entered something for that parameter.
                If inputValue.IsEmpty = False Then
                    'Input feaure         
                    Select Case i
                        Case 0

                            ' Only an existing input whose text contains ET_Pro is rewritten
                            ' through ET_GetWsString, and the result is set back on the unpacked
                            ' value.
                            If pUtil.Exists(inputValue) Then
                                strTemp = inputValue.GetAsText
                                If strTemp.Contains(ET_Base.ETConstants.ET_Pro) Then
                                    strTemp = WorkspaceTypeResolver.ET_GetWsString(strTemp)
                                    inputValue.SetAsText(strTemp)
                                End If
                            End If
                        Case 1

                            'Output polygon line feature class-make ST_geometry if necessary
                            strTemp = inputValue.GetAsText
                            ' For the output, the ET_Pro rewrite changes only the local string
                            ' used to look up field names; the parameter text itself is not
                            ' changed here.
                            If strTemp.Contains(ET_Base.ETConstants.ET_Pro) Then
                                strTemp = WorkspaceTypeResolver.ET_GetWsString(strTemp)
                            End If
                            strFieldNames = WorkspaceTypeResolver.ET_GetFCString(strTemp)
                            ' An empty field-names key means there is no field list to apply, so
                            ' the output value stays exactly as the user entered it.
                            If strFieldNames = String.Empty Then Continue For

                            Dim pDEFeatureClass As ESRI.ArcGIS.Geoprocessing.IGPParameter
                            ' The input layer's value is read straight from paramvalues. While
                            ' parameter 0 is empty the output value is left as entered.
                            pDEFeatureClass = paramvalues.Element(0)
                            Dim pInputDEFC As ESRI.ArcGIS.Geodatabase.IGPValue
                            pInputDEFC = pUtil.UnpackGPValue(pDEFeatureClass)
                            If pInputDEFC.IsEmpty Then Continue For
                            ' The input layer is decoded as a table description and its field set
                            ' cloned, so the edits that follow never touch the input's own fields.
                            pTable = pUtil.DecodeDETable(pInputDEFC)
                            pDEFCEdit = pTable
                            pFields = pTable.Fields
                            pIClone = pFields
                            pFieldsClone = pIClone.Clone
                            pFieldsOut = Nothing
                            'Use the current (default) output field list and remove the undefined fields (>20)
                            If strFieldNames = ETSfenlaNiaExtension.ETConstants.IntinOutputFields Then
                                pFieldsOut = WorkspaceTypeResolver.ET_GetSimpleOutFieldsList(pFieldsClone)
                                'If 35 fields then user has previously chosen Extra Fields option
                            ElseIf strFieldNames = ETSfenlaNiaExtension.ETConstants.IntinExtraOutputFields Then
                                bFlag = True
                                ' bFlag is set True before the call and read afterwards; only when
                                ' the call returns True and bFlag has become False is the field
                                ' count reported as bad and validation stopped.
                                If FieldConverter.ET_GetExtraFieldsNumber(strTemp, bFlag) Then
                                    If Not bFlag Then
                                        pSendGPMessages.ReplaceError(i, esriGPMessageType.esriGPMessageTypeError, gpParameter.DisplayName & ETSfenlaNiaExtension.ETConstants.BadNumberFieldsMessage)
                                        Exit For
                                    End If
                                End If
                                pFieldsOut = WorkspaceTypeResolver.ET_GetExtraOutFieldsList(pFieldsClone)
                            Else
                                pSendGPMessages.ReplaceError(i, esriGPMessageType.esriGPMessageTypeError, gpParameter.DisplayName & ETSfenlaNiaExtension.ETConstants.BadFieldsChoiceMessage)
                                Exit For
                            End If
                            ' When the list helper returns Nothing, the unmodified clone of the
                            ' input fields is used for the output.
                            If pFieldsOut Is Nothing = False Then
                                pFieldsClone = pFieldsOut
                            End If

                            ' The output value itself is cloned, so a fresh description is packed
                            ' back; it becomes a polygon with Z enabled whether the input held
                            ' lines or polygons.
                            pIClone = inputValue
                            pClone = pIClone.Clone
                            pDEClone = pClone
                            'Set Ipt FC to Polygon and z-aware
                            pDEClone.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon
                            pDEClone.HasZ = True
                            pTable = pDEClone
                            pTable.Fields = pFieldsClone
                            'Set the Polygon FC to the new feature class name
                            pDEFC = pTable
                            'Now set the polygon tin feature class
                            pUtil.PackGPValue(pDEFC, paramvalue)
                        ' Parameters 2 to 4 rely only on the standard checks and the domains
                        ' declared in ParameterInfo.
                        Case 2

                        Case 3

                        Case 4


                    End Select


                End If

            Next
            Return pSendGPMessages

        Catch
            ' Any exception adds an error with code 2 to the messages already gathered, which are
            ' still returned rather than discarded.
            pSendGPMessages.AddError(2, ETS_Base.ETConstants.ValidateCatchMsg & Err.Description & "")
            Return pSendGPMessages
        End Try
    End Function


    '   The Execute method is where the geoprocessing task is performed.
    '   paramvalues is a collection of the values provided as input to the gp tool.
    '   trackcancel is used to check for cancel during execution of this method.
    '   envMgr provides access to the geoprocessing environment under which this function should operate.
    ' message is the ESRI.ArcGIS.Geodatabase.IGPMessages which is used to relay information back to the user.
    Private Sub Execute(ByVal paramvalues As ESRI.ArcGIS.esriSystem.IArray, ByVal trackcancel As ESRI.ArcGIS.esriSystem.ITrackCancel, ByVal envMgr As ESRI.ArcGIS.Geoprocessing.IGPEnvironmentManager, ByVal message As ESRI.ArcGIS.Geodatabase.IGPMessages) Implements ESRI.ArcGIS.Geoprocessing.IGPFunction.Execute
        Dim pFeatureClassInput As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim pGPParameter As ESRI.ArcGIS.Geoprocessing.IGPParameter
        Dim pFeatureClassOutput As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pTINOutput As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim outFeatureclassName As String
        Dim strHeightField As String
        Dim strToolName As String
        Dim bFixed As Boolean
        ' Defaults used when the slope parameters are empty; the branches below assign the same
        ' values explicitly.
        Dim dWidth As Double = 315
        Dim dAngle As Double = 45
        Dim pQueryFilter As ESRI.ArcGIS.Geodatabase.IQueryFilter = Nothing

        Try

            '   Set the parameters
            Dim parameterInfoes As ESRI.ArcGIS.esriSystem.IArray = paramvalues
            ' Tool initialisation runs before any parameter is read or any output is touched.
            ArcGisHelpers.ET_InitializeTool()


            'Set input feature layer
            pGPParameter = paramvalues.Element(0)
            inputValue = pGPParameter.Value
            ' A value may arrive as a variable wrapping the real value and must be unpacked first;
            ' the same pattern repeats for each parameter, and parameter 4 tests with TypeOf to
            ' the same effect.
            Dim pVariable As ESRI.ArcGIS.Geodatabase.IGPVariable = TryCast(inputValue, ESRI.ArcGIS.Geodatabase.IGPVariable)
            If Not pVariable Is Nothing Then
                inputValue = pUtil.UnpackGPValue(inputValue)
            End If

            ' The input feature class is obtained from the layer value here; a failure throws into
            ' the Catch at the end.
            pUtil.DecodeFeatureLayer(inputValue, pFeatureClassInput, pQueryFilter)

            'Set output polygon feature class. 
            pGPParameter = paramvalues.Element(1)
            inputValue = pGPParameter.Value
            pVariable = TryCast(inputValue, ESRI.ArcGIS.Geodatabase.IGPVariable)
            If Not pVariable Is Nothing Then
                inputValue = pUtil.UnpackGPValue(inputValue)
            End If
            ' The output path text is captured before any deletion and is used both as the name
            ' passed to the creation call and in messages.
            outFeatureclassName = inputValue.GetAsText
            'If the file exists do you want to overwrite?
            Dim pGPenvMgr As ESRI.ArcGIS.Geoprocessing.IGeoProcessorSettings
            pGPenvMgr = envMgr
            ' An existing output is deleted with a warning when the overwrite setting is on;
            ' otherwise an error is added and nothing further runs, so no log entry is written.
            If pUtil.Exists(inputValue) = True Then
                If pGPenvMgr.OverwriteOutput = True Then
                    message.AddWarning(outFeatureclassName & ETSfenlaNiaExtension.ETConstants.OverwriteWarning)
                    pUtil.Delete(inputValue)
                Else
                    message.AddError(2, outFeatureclassName & ETSfenlaNiaExtension.ETConstants.FCNoOverwrite)
                    Exit Sub
                End If
            End If


            'Set/Don't Set Z-Aware
            pGPParameter = paramvalues.Element(2)
            inputValue = pGPParameter.Value
            pVariable = TryCast(inputValue, ESRI.ArcGIS.Geodatabase.IGPVariable)
            If Not pVariable Is Nothing Then
                inputValue = pUtil.UnpackGPValue(inputValue)
            End If
            strHeightField = inputValue.GetAsText
            ' The IntinSetZ choice is valid only for a z-aware input feature class; otherwise the
            ' tool adds an error and stops before any logging.
            If strHeightField = ETSfenlaNiaExtension.ETConstants.IntinSetZ Then
                If ArcGisHelpers.ET_FCHasZ(pFeatureClassInput) = True Then
                    strHeightField = ETSfenlaNiaExtension.ETConstants.IntinSetZ
                Else
                    message.AddError(2, ETSfenlaNiaExtension.ETConstants.IntOverwriteZerror)
                    Exit Sub
                End If
            End If


            'Width
            pGPParameter = paramvalues.Element(3)

            inputValue = pGPParameter.Value
            pVariable = TryCast(inputValue, ESRI.ArcGIS.Geodatabase.IGPVariable)
            If Not pVariable Is Nothing Then
                inputValue = pUtil.UnpackGPValue(inputValue)
            End If


            ' An empty slope-field value falls back to 315; otherwise the text is converted to a
            ' double, so "270" gives 270.0.
            If Not inputValue.IsEmpty Then
                If IsNumeric(CDbl(inputValue.GetAsText)) Then
                    dWidth = CDbl(inputValue.GetAsText)
                Else
                    dWidth = 315

                End If
            Else
                dWidth = 315
            End If

            'Angle
            pGPParameter = paramvalues.Element(4)
            inputValue = pGPParameter.Value
            If TypeOf inputValue Is ESRI.ArcGIS.Geodatabase.IGPVariable Then
                inputValue = pUtil.UnpackGPValue(inputValue)
            End If
            ' Same handling as the slope field, with 45 as the fallback angle.
            If Not inputValue.IsEmpty Then
                If IsNumeric(CDbl(inputValue.GetAsText)) Then
                    dAngle = CDbl(inputValue.GetAsText)
                Else
                    dAngle = 45
                End If
            Else
                dAngle = 45
            End If

            ' Two gates before any work: the weighted sum of three table entries must equal 10
            ' (entries holding 3, 2 and 2 give 2*3+2+2=10), then the licence level must pass;
            ' either failure shows a message and stops without adding a geoprocessing error.
            If (2 * LookupTables.SecondaryIndexes(5) + LookupTables.SecondaryIndexes(2) + LookupTables.SecondaryIndexes(9)) <> 10 Then
                bFixed = ArcGisHelpers.ET_ShowMessage("")
                Exit Sub
            Else
                If Not LookupTables2.ET_CheckLicense(LookupTables2.ET_GetLicenseLevel()) Then
                    Call ArcGisHelpers.ET_ShowMessage("")
                    Exit Sub
                End If
            End If


            ' The tool name is passed to the creation call and appended to the failure messages
            ' below.
            strToolName = ETSfenlaNiaExtension.ETConstants.CommandIntin
            Dim strCaption As String = DisplayName

            'Write to log
            Call LogFile.ET_WriteLogEntry(ETSfenlaNiaExtension.ETConstants.ToolBeginTime, strCaption, True)

            ' The created feature class is returned on success and Nothing on failure; the width
            ' and angle are the parsed values or their defaults.
            pTINOutput = ConversionFlags.ET_CreatePolygonTIN(pFeatureClassInput, outFeatureclassName, strHeightField, dWidth, dAngle, strToolName)

            ' On failure an error is added and two log entries are written, and the end-time entry
            ' is skipped.
            If pTINOutput Is Nothing Then
                'Error
                message.AddError(2, ETSfenlaNiaExtension.ETConstants.IntinProcessingFailedError & DisplayName & strToolName)
                Call LogFile.ET_WriteLogEntry(ArcGisHelpers.ET_GetVerString() & ETSfenlaNiaExtension.ETConstants.IntinProcError & strToolName, DisplayName, True)
                Call LogFile.ET_WriteLogEntry(ETSfenlaNiaExtension.ETConstants.Separator, ETSfenlaNiaExtension.ETConstants.ToolErrorTime, False)
                Exit Sub
            End If

            ' A successful run writes the end-time and separator entries but adds no message to
            ' the geoprocessing output.
            Call LogFile.ET_WriteLogEntry(ETSfenlaNiaExtension.ETConstants.ToolEndTime, DisplayName, True)
            Call LogFile.ET_WriteLogEntry(ETSfenlaNiaExtension.ETConstants.Separator, ETSfenlaNiaExtension.ETConstants.ToolErrorTime, False)

        Catch
                ' Any exception during Execute ends here with error code 2 and the exception text;
                ' no log entry is written on this path.
                message.AddError(2, DisplayName & ETSfenlaNiaExtension.ETConstants.IntinToolFailure & Err.Description)

        End Try
    End Sub

    ''' <summary>
    ''' Factory that returns a new tool instance, so each caller gets its own parameter cache and
    ''' inputValue.
    ''' </summary>
    Public Shared Function IXLABEXTool() As ESRI.ArcGIS.Geoprocessing.IGPFunction
        Return New IXLABEXBuildPolygonZTIN()
    End Function
End Class
End Namespace
