' A map tool that builds a profile from a single-part line or polygon graphic clicked in the focus
' map. On creation it stores the ArcMap application in ElevationTools.MxApplication, which every
' later member reads back. Enabled polls for surface layers and the state of the shared profile
' form. OnMouseDown picks the graphic under the cursor, reduces it to a polyline, moves the
' GraphicProfile tag from any other graphic onto it, and passes the polyline to
' ProfileGenerator.ET_SelectLayer. RemoveProfileRelatedGraphic and GetGraphicsGeometryPoly resend
' a tagged graphic the same way, but first project it into the map's spatial reference.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports RasterTools

Namespace FenlaNia
<ComClass(ETS_ProfileGraphic.ClassId, ETS_ProfileGraphic.InterfaceId, ETS_ProfileGraphic.EventsId)> _
<ProgId("FenlaNia.ETS_ProfileGraphic")> _
Public NotInheritable Class ETS_ProfileGraphic
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    Public Const ClassId As String = "A4B72F13-A1F9-49be-8414-409523F14EEB"
    Public Const InterfaceId As String = "501D6273-5E5E-4c01-A965-E17FB25ADA90"
    Public Const EventsId As String = "7307CEBD-6ED4-47d7-8702-F67EF5444AC3"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        'Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        'Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The key is the registry path built from ETS_Constants.sRegKeyFormat and the class GUID;
        ' registering it under the MxCommands category is what makes ArcMap list the tool.
        Dim regKey As String = String.Format(ETS_Constants.sRegKeyFormat, registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(ETS_Constants.sRegKeyFormat, registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

#Region "Private Data"

    ''' <summary>
    ''' These interface fields are reassigned from ElevationTools.MxApplication at the start of each
    ''' entry point, so no value is relied on between calls.
    ''' </summary>
    Private m_application As IApplication
    Private gMxDocument As IMxDocument
    Private gMap As IMap
    ''' <summary>
    ''' Starts True so that OnCreate enables the tool before Enabled has ever been polled;
    ''' afterwards it holds the last result Enabled computed.
    ''' </summary>
    Private m_bLastEnabled As Boolean = True
    Private gActiveView As IActiveView
    ''' <summary>
    ''' Assigned in OnClick from the focus map's basic graphics layer; declared WithEvents so that
    ''' container events can be handled.
    ''' </summary>
    Private WithEvents m_pGraphicsContainerEvents As IGraphicsContainerEvents_Event

#End Region

#Region "Public Sub New()"

   Public Sub New()

      m_category = ETS_Constants.c_sPCatSurface         'localizable text
      m_caption = ETS_Constants.STitle_ProfileByGraphic 'localizable text
      m_message = ETS_Constants.STitle_ProfileByGraphic 'localizable text
      m_toolTip = ETS_Constants.STitle_ProfileByGraphic 'localizable text
      m_name = ETS_Constants.CMD_NAME_GRAPHICS_PROFILE       'unique id, non-localizable (e.g. "MyCategory_MyTool")
      m_helpID = 1054
      m_helpFile = ETS_Constants.ETS_HELP_FILE

      m_bitmap = ImageResources.profile_graphic

      ' The cursor is built from embedded resource bytes; if that fails the error is only logged
      ' and m_cursor stays unset, so the tool uses the default cursor.
      Try

         Dim ms As New System.IO.MemoryStream(ImageResources.cursorSelect)
         m_cursor = New System.Windows.Forms.Cursor(ms)

      Catch ex As System.Exception

         LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ETS_ProfileGraphic.New", False)

      End Try

   End Sub
#End Region

#Region "Overriden Class Methods"

    ''' <summary>
    ''' Occurs when this command is created
    ''' </summary>
    ''' <param name="hook">Instance of the application</param>
    Public Overrides Sub OnCreate(ByVal hook As Object)

        Try

            ' If the combination of the loaded index values does not equal 28, the tool stays
            ' disabled and the hook is never stored, so the other members have no application to
            ' read.
            LookupTables.LoadIndexes()
            If 2 * LookupTables.PrimaryIndexes(5) + LookupTables.PrimaryIndexes(2) + LookupTables.PrimaryIndexes(9) + 2 * LookupTables.PrimaryIndexes(8) <> 28 Then

                m_enabled = False
                Exit Sub

            End If

            ' A Nothing hook leaves m_enabled untouched; a hook of any other type than
            ' IMxApplication disables the tool.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then

                    'save the App object
                    ElevationTools.MxApplication = hook
                    m_enabled = m_bLastEnabled
                Else
                    m_enabled = False
                End If
            End If

        Catch ex As System.Exception

            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ETS_ProfileGraphic.OnCreate", False)

        End Try

   End Sub


    Public Overrides ReadOnly Property Enabled() As Boolean
        Get

            ' Evaluated on every UI poll, so it rereads the document and active view each time; a
            ' layout view (not an IMap) always disables the tool.
            Dim bEnabled As Boolean = True

            'variables I need
            Dim colSLayers As Collection

            m_application = ElevationTools.MxApplication
            gMxDocument = m_application.Document
            gActiveView = gMxDocument.ActiveView

            'check for a surface layer
            colSLayers = New Collection
            If TypeOf gActiveView Is IMap Then

                ' ProfileIndex 0 means no surface layers have been counted yet, so the layer query
                ' runs again on each poll until one is found. With 3 surface layers ProfileIndex
                ' becomes 3, and later polls skip the query and check only the profile form.
                If AppGlobals.ProfileIndex = 0 Then
                    'see if there is a surface layer in the TOC
                    colSLayers = LayerQueries.ET_GfenlaNiaLayers(ETS_Constants.sSurfaceLayers, True, 0&)

                    If colSLayers Is Nothing Then
                        bEnabled = False
                    Else
                        'save the surface layer count
                        AppGlobals.ProfileIndex = colSLayers.Count

                        If AppGlobals.ProfileIndex = 0 Then
                            bEnabled = False
                        Else
                            bEnabled = True
                        End If
                    End If
                Else

                    ' With no form, or a disposed one, the tool is enabled; it is disabled only
                    ' while an open form's DisplayType is ETS_Constants.Profile.
                    If AppGlobals.ProfileForm Is Nothing Then
                       bEnabled = True
                    Else
                       If AppGlobals.ProfileForm.IsDisposed Then
                          bEnabled = True
                       Else
                          If AppGlobals.ProfileForm.DisplayType = ETS_Constants.Profile Then
                             bEnabled = False
                          Else
                             bEnabled = True
                          End If
                       End If
                    End If

                End If
            Else
                bEnabled = False
            End If

            ' Cached so that OnCreate can restore the last computed state.
            m_bLastEnabled = bEnabled
            Return m_bLastEnabled
        End Get
    End Property

    ''' <summary>
    ''' Occurs when this command is clicked
    ''' </summary>
    Public Overrides Sub OnClick()

        Try

            'get the IApplication interface
            m_application = ElevationTools.MxApplication
            gMxDocument = m_application.Document
            gActiveView = gMxDocument.FocusMap

            ' Hooks the graphics-container events to the focus map's basic graphics layer; the
            ' picking itself happens in OnMouseDown.
            m_pGraphicsContainerEvents = gMxDocument.FocusMap.BasicGraphicsLayer

            'everything happens in the onMouseDown()

        Catch ex As System.Exception

            MsgBox(g_sMSG_XCPTN & ex.Message)

            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ETS_ProfileGraphic.OnClick", False)

        Finally

            ArcGisHelpers.ET_ReleaseObject(gMxDocument)

        End Try

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try

            'get the IApplication interface
            m_application = ElevationTools.MxApplication
            gMxDocument = m_application.Document
            gMap = gMxDocument.FocusMap

            'set active view
            gActiveView = gMap

            Dim pEnvelope As IEnvelope
            Dim pGeometry As IGeometry

            Dim pScreenDisplay As IScreenDisplay = gActiveView.ScreenDisplay
            ' The screen pixel (X, Y) is turned into map coordinates so that elements can be
            ' located in map units.
            Dim pDisplayTransformation As IDisplayTransformation = pScreenDisplay.DisplayTransformation

            'setup the mappoint from the x and y
            Dim pMapPoint As IPoint = pDisplayTransformation.ToMapPoint(X, Y)

            Dim pGraphicsContainer As IGraphicsContainer = gMap
            ' Uses the document's search tolerance around the click point; only the first element
            ' found is used, even if graphics overlap.
            Dim pEnumElement As IEnumElement =
             pGraphicsContainer.LocateElements(pMapPoint, gMxDocument.SearchTolerance)

            ' Both a missing enumerator and an empty one end the click with a beep and change
            ' nothing.
            If pEnumElement Is Nothing Then
                Beep()
                Exit Sub
            End If

            pEnumElement.Reset()

            Dim pElement As IElement = pEnumElement.Next

            If pElement Is Nothing Then
                Beep()
                Exit Sub
            End If

            'select the element
            Dim pSelection As IGraphicsContainerSelect = gMap

            ' The picked graphic becomes the only selected element. Selection happens before
            ' validation, so a rejected graphic stays selected.
            pSelection.UnselectAllElements()
            pSelection.SelectElement(pElement)
            pEnvelope = gActiveView.Extent

            ' Redraws only the graphics phase, over the whole visible extent, so the new selection
            ' shows without redrawing layers.
            gActiveView.PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGraphics, Nothing, pEnvelope)

            pGeometry = pElement.Geometry

            'validate the selected graphic
            Dim pPolyline As IPolyline
            Dim pGeometryCollection As IGeometryCollection

            ' Only polygons and polylines are accepted, and each must reduce to a single path.
            ' Example: a one-ring polygon gives a one-path boundary and passes, while a polygon
            ' with a hole gives a two-path boundary and is rejected.
            If pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Then

                Dim pTopologicalOperator As ITopologicalOperator2
                pTopologicalOperator = pGeometry
                pPolyline = pTopologicalOperator.Boundary()

                'QI to geometryCollection
                pGeometryCollection = pPolyline

                'a polygon with more than one part
                If pGeometryCollection.GeometryCount > 1 Then
                    MsgBox(ETS_Constants.SSelectPlease, MsgBoxStyle.OkOnly)
                    Exit Sub
                End If

            ElseIf pGeometry.GeometryType = esriGeometryType.esriGeometryPolyline Then

                pPolyline = pGeometry

                'QI to geometryCollection
                pGeometryCollection = pPolyline

                ' A multipart polyline is rejected for the same reason, before any tag changes, so
                ' existing tags stay as they were.
                If pGeometryCollection.GeometryCount > 1 Then
                    MsgBox(ETS_Constants.SSelectPlease, MsgBoxStyle.OkOnly)
                    Exit Sub
                End If

            Else
                ' Points, multipoints and other geometry types get a different message from the
                ' multipart case.
                MsgBox(ETS_Constants.SUseProArC, MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            'clear the profile tag from the graphics in the container
            pGraphicsContainer.Reset()

            ' Walks every element in the map's graphics container and clears the GraphicProfile
            ' tag, so that after tagging at most one graphic carries it.
            Dim pContainerElement As IElement = pGraphicsContainer.Next

            Dim pElemProperties As IElementProperties2
            Dim vData As Object
            Dim strElemCustomProperty As String

                Do Until pContainerElement Is Nothing

                    pElemProperties = pContainerElement

                    vData = pElemProperties.CustomProperty

                    If Not vData Is Nothing Then
                        strElemCustomProperty = vData.ToString
                        If strElemCustomProperty = ET_Constants.GraphicProfile Then

                            ' Only elements whose custom property matches the tag are cleared;
                            ' other custom properties are left alone.
                            pElemProperties.CustomProperty = Nothing

                        End If
                    End If

                    pContainerElement = pGraphicsContainer.Next

                Loop

            'tag the selected graphic
            pElemProperties = pElement
            ' The tag is set after the clearing loop; in the reverse order the loop would erase
            ' the new tag as well.
            pElemProperties.CustomProperty = ET_Constants.GraphicProfile

            ' The polyline is passed in the graphic's own coordinates, with no projection, unlike
            ' GetGraphicsGeometryPoly.
            ProfileGenerator.ET_SelectLayer(pPolyline, ETS_Constants.sGRAPHICS)

        Catch ex As System.Exception

            MsgBox(g_sMSG_XCPTN & ex.Message)

            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ETS_ProfileGraphic.OnMouseDown", False)

        Finally

            ' Both the document and the map are passed to ET_ReleaseObject once a click has been
            ' handled, whether it succeeded or failed.
            ArcGisHelpers.ET_ReleaseObject(gMxDocument)
            ArcGisHelpers.ET_ReleaseObject(gMap)

        End Try

    End Sub
#End Region

#Region "Private Methods"

   ''' <summary>
   ''' Like OnMouseDown, it converts polygons to their boundary, but it does not reject multipart
   ''' shapes or show messages. Any other geometry type ends the method silently.
   ''' </summary>
   Private Sub GetGraphicsGeometryPoly(ByRef pElement As IElement)

      Try

         m_application = ElevationTools.MxApplication
         gMxDocument = m_application.Document
         gMap = gMxDocument.FocusMap

         Dim pGeometry As IGeometry = pElement.Geometry

         'validate the selected graphic
         Dim pPolyline As IPolyline = Nothing
         Dim pTopologicalOperator As ITopologicalOperator3

         Select Case pGeometry.GeometryType

            Case esriGeometryType.esriGeometryPolygon
               pTopologicalOperator = pGeometry
               pPolyline = pTopologicalOperator.Boundary()

            Case esriGeometryType.esriGeometryPolyline
               pPolyline = pGeometry

         End Select

         If pPolyline Is Nothing Then
            Exit Sub
         End If

         ' The boundary is given the source geometry's spatial reference so that Project knows
         ' which system it is converting from.
         pPolyline.SpatialReference = pGeometry.SpatialReference

         'project into the map's spatial reference
         Dim pMapSpatRef As ISpatialReference = gMap.SpatialReference

         ' Projecting into the focus map's spatial reference keeps the line in the same system as
         ' the map before it is passed to ET_SelectLayer.
         pPolyline.Project(pMapSpatRef)

         ProfileGenerator.ET_SelectLayer(pPolyline, ETS_Constants.sGRAPHICS)

      Catch ex As System.Exception

         MsgBox(g_sMSG_XCPTN & ex.Message)

         LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), "ETS_ProfileGraphic.GetGraphicsGeometryPoly", False)

      Finally

         ArcGisHelpers.ET_ReleaseObject(gMxDocument)
         ArcGisHelpers.ET_ReleaseObject(gMap)

      End Try

   End Sub

   ''' <summary>
   ''' Acts only on a graphic carrying the GraphicProfile tag and resends its geometry through
   ''' GetGraphicsGeometryPoly; exceptions are swallowed without logging.
   ''' </summary>
   Private Sub RemoveProfileRelatedGraphic(ByVal pElement As IElement)

      Try

         Dim pElemProperties As IElementProperties2 = pElement
         Dim sElemCustomProperty As String

         'clean-up old line graphic data
         Dim vData As Object = pElemProperties.CustomProperty
         If Not vData Is Nothing Then
            sElemCustomProperty = vData.ToString
            If sElemCustomProperty = ET_Constants.GraphicProfile Then
               GetGraphicsGeometryPoly(pElement)
            End If
         End If

      Catch ex As System.Exception

      End Try

   End Sub

#End Region

End Class
End Namespace
