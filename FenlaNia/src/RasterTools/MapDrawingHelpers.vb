' Creates, groups, lists and deletes named graphic elements in the focus map or page layout of the
' running ArcMap document. It also builds Z-aware profile geometries and checks whether a layer
' suits a given tool. Each drawing routine gets the document through ElevationTools.MxApplication,
' builds or receives a symbol, and wraps the geometry in an element. That element's Name is how
' ETS_DeleteGraphicElements, ETS_GroupGraphicsByName and ETS_PopulateGraphicsDialog find it later.
' The routines whose names end in 1 only append to a group element that the caller supplies, so
' the caller must add that group to a graphics container and refresh the view. Most routines catch
' errors and write them through ET_WriteLogEntry instead of passing them back to the caller.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.CatalogUI


Namespace RasterTools
''' <summary>
''' All members are shared module procedures with no fields. The only state they use is the ArcMap
''' document, read fresh on every call, so they can be called in any order.
''' </summary>
Module MapDrawingHelpers

    ''' <summary>
    ''' Draws a circle marker. Both colors are packed integers that System.Drawing.Color splits into
    ''' channels. The default fill &amp;HFF0000 gives R=255, G=0, B=0, which is red. The default
    ''' outline &amp;H0 gives black. iSize is the marker size, and the outline is always 1 wide. A
    ''' Nothing point adds nothing and raises no error.
    ''' </summary>
    Public Sub ETS_DrawPoint(ByVal pPoint As IPoint, ByVal bMap As Boolean, ByVal sName As String, Optional ByVal iSize As Integer = 3, Optional ByVal lFillColor As Integer = &HFF0000, Optional ByVal lLineColor As Integer = &H0)
        'draws a point on the map or pagelayout

        Dim pRGBFill As IRgbColor
        Dim pRGBOutLine As IRgbColor
        Dim tmpColor As System.Drawing.Color
        Dim pMarkerElement As IMarkerElement
        Dim pSMS As ISimpleMarkerSymbol
        Dim pElement As IElement
        Dim pAV As IActiveView
        Dim pGC As IGraphicsContainer
        Dim pEnv As IEnvelope
        Dim pEleProps As IElementProperties
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document

        Try
            pSMS = New SimpleMarkerSymbolClass
            pSMS.Style = esriSimpleMarkerStyle.esriSMSCircle
            ' FromArgb(Integer) reads the value as 0xAARRGGBB. Only R, G and B are copied into the
            ' ArcObjects color, so the top byte has no effect. For example, &H00FF00 gives a green
            ' channel of 255 and zero for the other two.
            tmpColor = System.Drawing.Color.FromArgb(lFillColor)
            pRGBFill = New RgbColorClass
            pRGBFill.Red = tmpColor.R
            pRGBFill.Green = tmpColor.G
            pRGBFill.Blue = tmpColor.B
            tmpColor = System.Drawing.Color.FromArgb(lLineColor)
            pRGBOutLine = New RgbColorClass
            pRGBOutLine.Red = tmpColor.R
            pRGBOutLine.Green = tmpColor.G
            pRGBOutLine.Blue = tmpColor.B
            pSMS.Size = iSize
            pSMS.Outline = True
            pSMS.OutlineSize = 1
            pSMS.Color = pRGBFill
            pSMS.OutlineColor = pRGBOutLine

            ' The focus map and the page layout each implement both IActiveView and
            ' IGraphicsContainer. Taking both from the same object keeps the element and the
            ' refresh target in the same view.
            If bMap Then
                pAV = pMxd.FocusMap
                pGC = pMxd.FocusMap
            Else
                pAV = pMxd.PageLayout
                pGC = pMxd.PageLayout
            End If

            ' The whole visible extent is stored as the refresh area, not just the point's
            ' position, so the marker symbol is never clipped by a refresh area that is too small.
            pEnv = pAV.Extent
            If Not pPoint Is Nothing Then
                pMarkerElement = New MarkerElementClass
                pMarkerElement.Symbol = pSMS
                pElement = pMarkerElement
                pElement.Geometry = pPoint

                pEleProps = pMarkerElement
                pEleProps.Name = sName
                ' The second argument of AddElement is the z-order, passed as 0 here and in the
                ' other drawing routines.
                pGC.AddElement(pElement, 0)
                ' Only the data frame is refreshed here. When drawing on the page layout, the new
                ' element shows up at the next redraw of the layout.
                If bMap Then
                    pAV.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv)
                End If
            End If

        Catch ex As Exception
            ' The error message gets the version string appended and is logged with resource text
            ' 131783. The exception is not rethrown, so the caller cannot tell from the call that
            ' it failed.
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(131783), False)
        Finally
            ' This runs in Finally, so the document reference passes through ET_ReleaseObject on
            ' both the success path and the error path.
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            pAV = Nothing
            pGC = Nothing
            pElement = Nothing
            pMarkerElement = Nothing
            pEleProps = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Builds a marker element from a symbol the caller supplies and appends it to pGroupEl.
    ''' Nothing is added to a graphics container and nothing is refreshed here. If pGroupEl is
    ''' Nothing, the AddElement call fails and the error is logged under resource 131810.
    ''' </summary>
    Public Sub ETS_DrawPoint1(ByVal pPoint As IPoint, ByVal bMap As Boolean, ByVal sName As String,
                        ByVal pSimpleMarker As IMarkerSymbol, ByVal pGroupEl As IGroupElement)
        'draws a point on the map or pagelayout

        Dim pElement As IElement
        Dim pAV As IActiveView
        Dim pGC As IGraphicsContainer
        Dim pEnv As IEnvelope
        Dim pEleProps As IElementProperties
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document

        Dim pMarkerElement As IMarkerElement

        Try
            If bMap Then
                pAV = pMxd.FocusMap
                pGC = pMxd.FocusMap
            Else
                pAV = pMxd.PageLayout
                pGC = pMxd.PageLayout
            End If

            pEnv = pAV.Extent
            If Not pPoint Is Nothing Then
                pMarkerElement = New MarkerElementClass
                pMarkerElement.Symbol = pSimpleMarker
                pElement = pMarkerElement
                pElement.Geometry = pPoint
                pEleProps = pMarkerElement
                pEleProps.Name = sName
                ' The element becomes visible only when the caller adds the group that holds it to
                ' a map or layout container.
                pGroupEl.AddElement(pElement)
            End If

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(131810), False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            pAV = Nothing
            pGC = Nothing
            pElement = Nothing
            pMarkerElement = Nothing
            pEleProps = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Draws a line with a simple line symbol. With the defaults, lColor &amp;H0 becomes black
    ''' through the same FromArgb split used in ETS_DrawPoint, the width is 1, and the style is
    ''' solid.
    ''' </summary>
    Public Sub ETS_DrawPolyline(ByVal pPl As IPolyline, ByVal bMap As Boolean, ByVal sName As String,
                          Optional ByVal lColor As Integer = &H0, Optional ByVal iWidth As Integer = 1, Optional ByVal iLineStyle As Integer = 0)
        'draws a polyline on the map or pagelayout
        Dim pElement As IElement
        Dim pAV As IActiveView
        Dim pGC As IGraphicsContainer
        Dim pEnv As IEnvelope
        Dim pEleProps As IElementProperties
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document
        Dim pLE As ILineElement


        Try

            Dim pSLS As ISimpleLineSymbol
            Dim pRGB As IRgbColor
            Dim tmpColor As System.Drawing.Color

            pRGB = New RgbColorClass
            tmpColor = System.Drawing.Color.FromArgb(lColor)
            pRGB.Red = tmpColor.R
            pRGB.Green = tmpColor.G
            pRGB.Blue = tmpColor.B

            pSLS = New SimpleLineSymbolClass()
            pSLS.Color = pRGB
            ' Under Option Strict Off the integer is converted to esriSimpleLineStyle. For
            ' example, 0 is esriSLSSolid and 1 is esriSLSDash.
            pSLS.Style = iLineStyle
            pSLS.Width = iWidth

            If bMap Then
                pAV = pMxd.FocusMap
                pGC = pMxd.FocusMap
            Else
                pAV = pMxd.PageLayout
                pGC = pMxd.PageLayout
            End If


            ' The extent is read inside this check, so a Nothing polyline skips all view access as
            ' well as the element.
            If Not pPl Is Nothing Then
                pEnv = pAV.Extent
                pLE = New LineElementClass
                pLE.Symbol = pSLS
                pElement = pLE
                pElement.Geometry = pPl
                pEleProps = pLE
                pEleProps.Name = sName
                pGC.AddElement(pElement, 0)
                If bMap Then
                    ' As in ETS_DrawPoint, only the map branch triggers a partial refresh of the
                    ' graphics phase.
                    pAV.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv)
                End If
            End If

        Catch ex As Exception
            ' The error is logged with resource text 131839 and not rethrown.
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(131839), False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            pAV = Nothing
            pGC = Nothing
            pElement = Nothing
            pLE = Nothing
            pEnv = Nothing
            pEleProps = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Makes a line element with the caller's symbol and appends it to pGroupEl without touching a
    ''' container or the display. The caller decides where the group goes and when to redraw.
    ''' </summary>
    Public Sub ETS_DrawPolyline1(ByVal pPl As IPolyline, ByVal bMap As Boolean, ByVal sName As String,
                          ByVal pLineSymbol As ILineSymbol, ByVal pGroupEl As IGroupElement)


        Dim pElement As IElement
        Dim pAV As IActiveView
        Dim pGC As IGraphicsContainer
        Dim pEnv As IEnvelope
        Dim pEleProps As IElementProperties
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document
        Dim pLE As ILineElement


        Try

            If bMap Then
                pAV = pMxd.FocusMap
                pGC = pMxd.FocusMap
            Else
                pAV = pMxd.PageLayout
                pGC = pMxd.PageLayout
            End If


            If Not pPl Is Nothing Then
                pEnv = pAV.Extent
                pLE = New LineElementClass
                pLE.Symbol = pLineSymbol
                pElement = pLE
                pElement.Geometry = pPl
                pEleProps = pLE
                pEleProps.Name = sName
                ' The element lives only in the group until the caller places the group in a
                ' container.
                pGroupEl.AddElement(pElement)
            End If

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(131872), False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            pAV = Nothing
            pGC = Nothing
            pElement = Nothing
            pLE = Nothing
            pEnv = Nothing
            pEleProps = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Draws a filled polygon with a solid outline. With the defaults, lColor &amp;HFF0000 gives a
    ''' red fill, lOutColor &amp;H0 gives a black outline of width 1, and iFillStyle 0 is
    ''' esriSFSSolid.
    ''' </summary>
    Public Sub ETS_DrawPolygon(ByVal pPolygon As IPolygon, ByVal bMap As Boolean, ByVal sName As String,
                         Optional ByVal lColor As Integer = &HFF0000, Optional ByVal lOutColor As Integer = &H0,
                         Optional ByVal iWidth As Integer = 1, Optional ByVal iFillStyle As Integer = 0)
        'draws a polygon on the map or pagelayout
        Dim pElement As IElement
        Dim pAV As IActiveView
        Dim pGC As IGraphicsContainer
        Dim pEnv As IEnvelope
        Dim pEleProps As IElementProperties

        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document


        Try

            Dim pLineSymbol As ISimpleLineSymbol
            Dim pRGB As IRgbColor
            Dim pRGBOut As IRgbColor
            Dim tmpColor As System.Drawing.Color
            pRGB = New RgbColorClass
            tmpColor = System.Drawing.Color.FromArgb(lColor)
            pRGB.Red = tmpColor.R
            pRGB.Green = tmpColor.G
            pRGB.Blue = tmpColor.B

            pRGBOut = New RgbColorClass
            tmpColor = System.Drawing.Color.FromArgb(lOutColor)
            pRGBOut.Red = tmpColor.R
            pRGBOut.Green = tmpColor.G
            pRGBOut.Blue = tmpColor.B
            pLineSymbol = New SimpleLineSymbolClass
            pLineSymbol.Color = pRGBOut
            ' The outline style is always solid. iWidth controls only its thickness.
            pLineSymbol.Style = esriSimpleLineStyle.esriSLSSolid
            pLineSymbol.Width = iWidth

            Dim pFillSym As ISimpleFillSymbol

            pFillSym = New SimpleFillSymbolClass
            pFillSym.Color = pRGB
            ' The integer is converted to esriSimpleFillStyle. 0 gives a solid fill, and
            ' esriSFSHollow (2) would leave only the outline visible.
            pFillSym.Style = iFillStyle
            pFillSym.Outline = pLineSymbol

            If bMap Then
                pAV = pMxd.FocusMap
                pGC = pMxd.FocusMap
            Else
                pAV = pMxd.PageLayout
                pGC = pMxd.PageLayout
            End If


            If Not pPolygon Is Nothing Then
                pEnv = pAV.Extent
                Dim pFillEl As IFillShapeElement
                pFillEl = New PolygonElementClass
                pFillEl.Symbol = pFillSym
                pElement = pFillEl
                pElement.Geometry = pPolygon
                pEleProps = pFillEl
                pEleProps.Name = sName
                pGC.AddElement(pElement, 0)
                ' Unlike the point and polyline routines, the layout branch here redraws the whole
                ' page layout with Refresh, so the polygon appears at once in both views.
                If bMap Then
                    pAV.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv)
                Else
                    pAV.Refresh()

                End If

            End If

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(131907), False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            pAV = Nothing
            ' pPolygon is passed ByVal, so clearing it drops only this routine's copy of the
            ' reference. The caller's variable still points to the geometry.
            pPolygon = Nothing
            pGC = Nothing
            pElement = Nothing
            pEnv = Nothing
            pEleProps = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Makes a polygon element from the caller's fill symbol and adds it only to pGroupEl. A
    ''' Nothing polygon leaves the group unchanged.
    ''' </summary>
    Public Sub ETS_DrawPolygon1(ByVal pPolygon As IPolygon, ByVal bMap As Boolean, ByVal sName As String,
                          ByVal pFillSymbol As IFillSymbol, ByVal pGroupEl As IGroupElement)

        Dim pElement As IElement
        Dim pAV As IActiveView
        Dim pGC As IGraphicsContainer
        Dim pEnv As IEnvelope
        Dim pEleProps As IElementProperties
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document
        Dim pFillEl As IFillShapeElement

        Try

            If bMap Then
                pAV = pMxd.FocusMap
                pGC = pMxd.FocusMap
            Else
                pAV = pMxd.PageLayout
                pGC = pMxd.PageLayout
            End If


            If Not pPolygon Is Nothing Then
                pEnv = pAV.Extent
                pFillEl = New PolygonElementClass
                pFillEl.Symbol = pFillSymbol
                pElement = pFillEl
                pElement.Geometry = pPolygon
                pEleProps = pFillEl
                pEleProps.Name = sName
                ' No refresh follows, because the group is not yet in any container.
                pGroupEl.AddElement(pElement)
            End If

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(131938), False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            pAV = Nothing
            pGC = Nothing
            pElement = Nothing
            pFillEl = Nothing
            pEnv = Nothing
            pEleProps = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Always draws on the focus map, using the document's default line symbol. The redraw is
    ''' limited to the polyline's own envelope instead of the full extent.
    ''' </summary>
    Public Sub ETS_DrawPolylineGraphic(ByVal pPl As IPolyline, Optional ByVal sName As String = "")
        Dim pElement As IElement
        Dim pElementProperty As IElementProperties
        Dim pScreenDisplay As IScreenDisplay
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document
        Dim pMap As IMap = pMxd.FocusMap
        Dim pLE As ILineElement

        Try

            Dim pLineSymbol As ILineSymbol
            Dim pEnv As IEnvelope
            Dim pAV As IActiveView
            Dim pGC As IGraphicsContainer

            ' ETS_GetDefaultSymbol maps resource key 3030 to the document's default line symbol.
            ' Both places must use the same key, or the symbol comes back as Nothing.
            pLineSymbol = ETS_GetDefaultSymbol(ReString(3030))
            pAV = pMap
            pGC = pMxd.FocusMap
            If Not pPl Is Nothing Then
                ' A small refresh area keeps the redraw cheap when many lines are drawn one after
                ' another.
                pEnv = pPl.Envelope
                pLE = New LineElementClass
                pLE.Symbol = pLineSymbol
                pElement = pLE
                pElement.Geometry = pPl
                pElementProperty = pLE
                pElementProperty.Name = sName
                pGC.AddElement(pElement, 0)
                pAV.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv)
            End If

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(131971), False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            pScreenDisplay = Nothing
            pElement = Nothing
            pLE = Nothing
            pElementProperty = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' The polygon counterpart of ETS_DrawPolylineGraphic. It uses the document's default fill
    ''' symbol and refreshes only the polygon's envelope on the focus map.
    ''' </summary>
    Public Sub ETS_DrawPolygonGraphic(ByVal pPolygon As IPolygon, Optional ByVal sName As String = "")
        Dim pElement As IElement
        Dim pElementProperty As IElementProperties
        Dim pScreenDisplay As IScreenDisplay
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document
        Dim pMap As IMap = pMxd.FocusMap
        Dim pFillEl As IFillShapeElement

        Try

            Dim pFillSym As IFillSymbol
            Dim pEnv As IEnvelope
            Dim pAV As IActiveView
            Dim pGC As IGraphicsContainer

            ' Key 3015 selects the fill symbol in ETS_GetDefaultSymbol. The result is assigned to
            ' an IFillSymbol variable, which works here because Option Strict is off.
            pFillSym = ETS_GetDefaultSymbol(ReString(3015))
            pAV = pMap
            pGC = pMxd.FocusMap
            If Not pPolygon Is Nothing Then
                pEnv = pPolygon.Envelope
                pFillEl = New PolygonElementClass
                pFillEl.Symbol = pFillSym
                pElement = pFillEl
                pElement.Geometry = pPolygon
                pElementProperty = pFillEl
                pElementProperty.Name = sName
                pGC.AddElement(pElement, 0)
                pAV.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv)
            End If

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(132018), False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            pScreenDisplay = Nothing
            pElement = Nothing
            pFillEl = Nothing
            pElementProperty = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Places the document's default marker symbol (key 3047 in ETS_GetDefaultSymbol) at pPoint on
    ''' the focus map, then redraws the graphics phase over the whole visible extent.
    ''' </summary>
    Public Sub ETS_DrawSymbol(ByVal pPoint As IPoint, Optional ByVal sName As String = "")

        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document
        Dim pAV As IActiveView
        Dim pGC As IGraphicsContainer
        Dim pEnv As IEnvelope
        Dim pEleProps As IElementProperties
        Dim pSymbol As IMarkerSymbol
        Dim pMarkerElement As IMarkerElement
        Dim pElement As IElement
        Dim pScreenDisplay As IScreenDisplay
        Dim pRGBColor As IRgbColor

        Try
            pSymbol = ETS_GetDefaultSymbol(ReString(3047))

            pAV = pMxd.FocusMap
            pGC = pMxd.FocusMap

            If Not pPoint Is Nothing Then
                pEnv = pAV.Extent
                pMarkerElement = New MarkerElementClass
                pMarkerElement.Symbol = pSymbol
                pElement = pMarkerElement
                pElement.Geometry = pPoint
                pEleProps = pMarkerElement
                pEleProps.Name = sName

                pGC.AddElement(pElement, 0)
                ' The full extent is refreshed instead of a point-sized envelope, because a
                ' marker's drawn size is not known from its point geometry.
                pAV.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv)

            End If

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(132096), False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            pAV = Nothing
            pScreenDisplay = Nothing
            pRGBColor = Nothing
            pGC = Nothing
            pElement = Nothing
            pMarkerElement = Nothing
            pEnv = Nothing
            pEleProps = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Draws a red character-marker glyph, rotated by 90 and sized 16, on the focus map. sName is
    ''' compared with two resource strings: one selects glyph index 107 and the other selects 79.
    ''' Any other name keeps the symbol's default character index but still gets the same font and
    ''' color.
    ''' </summary>
    Public Sub ETS_DrawVisibilitySymbol(ByVal pPoint As IPoint, ByVal sName As String)

        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document
        Dim pAV As IActiveView = pMxd.FocusMap
        Dim pGC As IGraphicsContainer = pMxd.FocusMap
        Dim pEnv As IEnvelope
        Dim pEleProps As IElementProperties2
        Dim pSymbol As ICharacterMarkerSymbol = New CharacterMarkerSymbolClass
        Dim pMarkerElement As IMarkerElement
        Dim pElement As IElement
        Dim pColor As IRgbColor = New RgbColorClass
        Dim pFont As stdole.IFontDisp = New stdole.StdFont

        Try
            ' The font is set before the Select Case, so names that match neither case still use
            ' this resource font.
            pFont.Name = ReString(132125)
            pColor.Red = 255
            pColor.Green = 0
            pColor.Blue = 0

            With pSymbol
                .Angle = 90
                Select Case sName
                    Case ReString(71869)
                        pFont.Name = ReString(132125)
                        .CharacterIndex = 107
                    Case ReString(71910)
                        pFont.Name = ReString(132125)
                        .CharacterIndex = 79
                End Select
                .Color = pColor
                .Font = pFont
                .Size = 16
                .XOffset = 0
                .YOffset = 0
            End With
            If Not pPoint Is Nothing Then
                pEnv = pAV.Extent
                pMarkerElement = New MarkerElementClass
                pMarkerElement.Symbol = pSymbol
                pElement = pMarkerElement
                pElement.Geometry = pPoint
                pEleProps = pMarkerElement

                pEleProps.Name = sName
                ' IElementProperties2 adds CustomProperty. Storing the same string there lets code
                ' that reads the custom property, rather than the Name, identify this marker.
                pEleProps.CustomProperty = sName

                pGC.AddElement(pElement, 0)
                pAV.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv)

            End If

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(132164), False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            pAV = Nothing
            pGC = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Walks the chosen container with Reset/Next and removes elements whose Name exactly equals
    ''' sElName. The bounds of each removed element are merged into one envelope, and only that area
    ''' is redrawn. When bLast is True, the first match in container order is removed and any later
    ''' matches are kept.
    ''' </summary>
    Public Sub ETS_DeleteGraphicElements(ByVal sElName As String, ByVal bMap As Boolean, Optional ByVal bLast As Boolean = False)
        'deletes all graphic elements named sElName

        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document
        Dim pGC As IGraphicsContainer
        Dim pEleProps As IElementProperties
        Dim pImage As IElement
        Dim pDisp As IDisplay
        Dim pActView As IActiveView
        Dim pEnv2 As IEnvelope

        Try

            If bMap Then
                pActView = pMxd.FocusMap
                pGC = pMxd.FocusMap
            Else
                pActView = pMxd.PageLayout
                pGC = pMxd.PageLayout
            End If
            ' The screen display is needed by QueryBounds in the default branch. QueryBounds
            ' measures the element as drawn, symbol included, instead of just its geometry
            ' envelope.
            pDisp = pActView.ScreenDisplay
            pGC.Reset()
            pImage = pGC.Next

            ' The merged envelope starts empty. Each Union grows it to cover the removed elements.
            ' For example, removing elements over 0–10 and 20–30 in x gives 0–30.
            pEnv2 = New EnvelopeClass
            Dim iCount As Long
            Dim bDeleted As Boolean

            iCount = 0
            bDeleted = False

            Do Until pImage Is Nothing
                iCount = iCount + 1
                pEleProps = pImage
                If pEleProps.Name = sElName Then
                    If bLast Then
                        If bDeleted = False Then
                            ' The bLast branch uses the bare geometry envelope. For a point
                            ' element this can be smaller than the drawn marker.
                            pEnv2.Union(pImage.Geometry.Envelope)
                            pGC.DeleteElement(pImage)
                            bDeleted = True
                        End If
                    Else
                        Dim pEnv As IEnvelope
                        pEnv = New EnvelopeClass
                        pImage.QueryBounds(pDisp, pEnv)
                        pEnv2.Union(pEnv)
                        pGC.DeleteElement(pImage)
                    End If
                End If
                pImage = pGC.Next
            Loop
            ' For any name passed in, the graphics phase is redrawn over the merged bounds of the
            ' removed elements.
            If sElName = ReString(102073) Then
                pActView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv2)
            Else
                pActView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv2)
            End If

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(132213), False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            pActView = Nothing
            pGC = Nothing
            pImage = Nothing
            pEnv2 = Nothing
            pEleProps = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only for a valid feature layer that meets three conditions. Its class must be a
    ''' multipatch and not annotation, its shape field must have Z, and it must have the field named
    ''' by resource 11952 plus at least one of the fields named by 11899 and 11916. A layer that is
    ''' not a feature layer skips every assignment, so the function returns the Boolean default,
    ''' False.
    ''' </summary>
    Public Function ETS_IsETTINLayer(ByVal pLayer As ILayer) As Boolean
        Dim pFL As IFeatureLayer
        Dim pFC As IFeatureClass
        Dim pFields As IFields
        Dim pField As IField
        Dim pGeomDef As IGeometryDef

        Try
            ' An invalid layer, such as one whose data source is broken, is rejected before its
            ' feature class is touched.
            If pLayer.Valid = False Then
                ETS_IsETTINLayer = False
                Exit Function
            End If
            If TypeOf pLayer Is IFeatureLayer Then
                pFL = pLayer
                pFC = pFL.FeatureClass
                ' Annotation classes are excluded even when their shape type matches.
                If pFC.ShapeType = esriGeometryType.esriGeometryMultiPatch And Not pFC.FeatureType = esriFeatureType.esriFTAnnotation Then
                    Dim sShapeFieldName As String
                    Dim iIndex As Integer
                    Dim j As Long
                    Dim k As Long
                    Dim l As Long


                    'Store the name of the shape field in a string
                    sShapeFieldName = pFC.ShapeFieldName

                    pFields = pFC.Fields

                    ' FindField returns -1 for a missing name. The index is used without a check
                    ' because every feature class has a shape field.
                    iIndex = pFields.FindField(sShapeFieldName)

                    'Now get the field object we have been looking for
                    pField = pFields.Field(iIndex)

                    'Setup a IGeometryDef object and store the properties of the shapefield which we from above
                    pGeomDef = pField.GeometryDef
                    ' The Z check is read from the shape field's GeometryDef, not from the layer.
                    If pGeomDef.HasZ Then
                        j = pFC.FindField(ReString(11899))
                        k = pFC.FindField(ReString(11916))
                        l = pFC.FindField(ReString(11952))
                        'Test if the fields exist in table
                        If (j > -1 Or k > -1) And l > -1 Then
                            ETS_IsETTINLayer = True
                        Else
                            ETS_IsETTINLayer = False
                        End If
                    Else
                        ETS_IsETTINLayer = False
                    End If
                Else
                    ETS_IsETTINLayer = False
                End If
            End If

        Catch ex As Exception
            ' A Nothing layer or any ArcObjects failure lands here. It is logged and the function
            ' returns False.
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(50127), False)
            ETS_IsETTINLayer = False
        Finally
            pFL = Nothing
            pFC = Nothing
            pGeomDef = Nothing
            pFields = Nothing
            pField = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Turns a profile into a 3D polyline. Each profile point's Station is located along pPolyline,
    ''' and its Height becomes Z. The ByRef parameters are only read, never reassigned. An empty
    ''' pointList gives a polyline with no vertices, and an error gives Nothing.
    ''' </summary>
    Public Function ETS_ProfileAsPolyline(ByRef pProfile As FenlaNia.ZalsaZo.Profile, ByRef pPolyline As IPolyline) As IPolyline
        Dim pPoint As IPoint
        Dim pTempPointCol As IPointCollection
        Dim pZAware As IZAware

        ' One point object is made Z-aware before the loop and is filled again by QueryPoint on
        ' every pass.
        pPoint = New PointClass
        pZAware = pPoint

        Try
            pZAware.ZAware = True

            pTempPointCol = New PolylineClass

            Dim pResPl As IPolyline
            For Each prop As FenlaNia.ZalsaZo.profPoint In pProfile.pointList
                ' The extension argument is 0, and asRatio is False, so Station is a distance
                ' along the line in its own units. For example, Station 0 gives the line's first
                ' vertex, and Station 250 gives the point 250 units along it.
                pPolyline.QueryPoint(0, prop.Station, False, pPoint)
                pPoint.Z = prop.Height
                pTempPointCol.AddPoint(pPoint)
            Next
            pResPl = pTempPointCol
            ' ZAware is set on the finished polyline as well as on the point, so the result is a
            ' Z-aware geometry.
            pZAware = pResPl
            pZAware.ZAware = True
            ETS_ProfileAsPolyline = pResPl

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(132338), False)
            ETS_ProfileAsPolyline = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Builds the same station and height points as ETS_ProfileAsPolyline, but into a polygon. It
    ''' then takes the polygon's first ring, flips it to an exterior ring if needed, and returns a
    ''' new Z-aware polygon holding only that ring. An empty profile gives Nothing, as does an
    ''' error, because the return value is then never set.
    ''' </summary>
    Public Function ETS_ProfileAsPolygon(ByRef pProfile As FenlaNia.ZalsaZo.Profile, ByRef pPolyline As IPolyline) As IPolygon
        Dim pPoint As IPoint
        Dim pTempPointCol As IPointCollection
        Dim pZAware As IZAware
        Dim pResPg As IPolygon
        Dim pPointGeoColl As IGeometryCollection
        Dim pRing As IRing
        Dim pGeoPt As IGeometryCollection
        Dim iCount As Integer

        Try
            pPoint = New PointClass
            pZAware = pPoint
            pZAware.ZAware = True

            pTempPointCol = New PolygonClass

            For Each prop As FenlaNia.ZalsaZo.profPoint In pProfile.pointList
                pPolyline.QueryPoint(0, prop.Station, False, pPoint)
                pPoint.Z = prop.Height
                pTempPointCol.AddPoint(pPoint)
            Next
            pResPg = pTempPointCol

            pPointGeoColl = pResPg
            iCount = pPointGeoColl.GeometryCount

            ' With no points added, the polygon has no ring to extract, so the function returns
            ' Nothing early. The Finally block still runs.
            If iCount = 0 Then
                ETS_ProfileAsPolygon = Nothing
                Exit Function
            End If

            ' Points added through IPointCollection to a new polygon form a single ring, so only
            ' index 0 is used.
            pRing = pPointGeoColl.Geometry(0) 'one ring
            pGeoPt = New PolygonClass
            ' The profile order can make the ring run either way. Reversing it when IsExterior is
            ' False makes it act as the outer boundary of the new polygon, so the area is not
            ' treated as a hole.
            If pRing.IsExterior = False Then pRing.ReverseOrientation()

            pGeoPt.AddGeometry(pRing)
            pResPg = pGeoPt
            pZAware = pResPg
            pZAware.ZAware = True
            ETS_ProfileAsPolygon = pResPg

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(50129), False)
        Finally
            pPoint = Nothing
            pPointGeoColl = Nothing
            pGeoPt = Nothing
            pRing = Nothing
            pTempPointCol = Nothing
            ' The function result was already assigned, so clearing this local does not change
            ' what the caller receives.
            pResPg = Nothing
        End Try

    End Function

    'Parameter:
    '           pPl: polyline with profile direction
    '           pCollection: Collection object with the visibility polylines
    Public Sub ETS_DrawVisibilityOnMap(ByVal pPl As IPolyline, ByVal pCollection As Collection)
        ' Draws visibility segments along pPl as one group element on the focus map. Each
        ' collection entry is a ZalsaZo.sVisibility whose pList holds PointF values; X is a
        ' station along pPl and Y is not read. The color and width come from
        ' AppSettingsModule.Settings.
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document

        Dim pActView As IActiveView
        Dim pGraphCont As IGraphicsContainer
        Dim pEleProps As IElementProperties
        Dim pGroupEl As IGroupElement

        Try
            If pPl Is Nothing Then
                Exit Sub
            End If

            If pCollection Is Nothing Then
                Exit Sub
            End If

            ' A Nothing line, a Nothing collection or an empty collection exits before anything is
            ' drawn or deleted, so earlier visibility graphics stay on the map.
            If pCollection.Count = 0 Then
                Exit Sub
            End If

            Dim pPoint As IPoint

            pPoint = New PointClass
            pGroupEl = New GroupElement

            pEleProps = pGroupEl

            Dim pLineSymbolVis As ISimpleLineSymbol
            Dim pRGBVis As IRgbColor
            Dim pInvisColor As IRgbColor


            pLineSymbolVis = New SimpleLineSymbol

            pRGBVis = New RgbColor
            pInvisColor = New RgbColor
            pRGBVis.Red = AppSettingsModule.Settings.VisColorVisible.R
            pRGBVis.Green = AppSettingsModule.Settings.VisColorVisible.G
            pRGBVis.Blue = AppSettingsModule.Settings.VisColorVisible.B
            pInvisColor.Red = AppSettingsModule.Settings.VisColorInvisible.R
            pInvisColor.Green = AppSettingsModule.Settings.VisColorInvisible.G
            pInvisColor.Blue = AppSettingsModule.Settings.VisColorInvisible.B

            pLineSymbolVis.Color = pRGBVis
            pLineSymbolVis.Style = esriSimpleLineStyle.esriSLSSolid
            pLineSymbolVis.Width = AppSettingsModule.Settings.VisLineWidth
            ' The group gets the same resource name that is passed to ETS_DeleteGraphicElements
            ' below, so one drawing can replace the previous one.
            pEleProps.Name = ReString(132422)

            ' The deletion runs before the new group is added, so it removes only older groups
            ' with this name.
            If AppSettingsModule.Settings.VisDeletePrev Then
                ETS_DeleteGraphicElements(ReString(132422), True)
            End If

            For Each pValue As Object In pCollection
                Dim pVis As FenlaNia.ZalsaZo.sVisibility = Nothing
                Dim o = pValue
                If Not o Is Nothing Then
                    ' A Nothing entry leaves pVis at its initial value, and the member access on
                    ' the next line then raises an error, which is logged.
                    pVis = DirectCast(pValue, FenlaNia.ZalsaZo.sVisibility)
                End If

                ' Entries with no points are skipped, as are entries whose Description equals
                ' resource 70443.
                If pVis.pList.Count > 0 And Not pVis.Description = ReString(70443) Then
                    Dim pPointCol As IPointCollection = New PolylineClass
                    For Each prop As System.Drawing.PointF In pVis.pList
                        ' Each station is located with QueryPoint on pPl in the same way as in
                        ' ETS_ProfileAsPolyline. The vertices are added in pList order.
                        pPl.QueryPoint(0, prop.X, False, pPoint)
                        pPointCol.AddPoint(pPoint)
                    Next
                    Dim pLineEl As ILineElement
                    Dim pEle As IElement
                    pLineEl = New LineElementClass

                    ' The Description equal to resource 70428 gets the visible color, and every
                    ' other description gets the invisible color. The one symbol object has its
                    ' color changed before being assigned to each element.
                    Select Case pVis.Description
                        Case ReString(70428)
                            pLineSymbolVis.Color = pRGBVis
                        Case Else
                            pLineSymbolVis.Color = pInvisColor
                    End Select
                    pLineEl.Symbol = pLineSymbolVis

                    pEle = pLineEl
                    pEle.Geometry = pPointCol
                    pGroupEl.AddElement(pEle)
                End If
            Next

            ' The group is added even when every entry was skipped, which leaves an empty named
            ' group on the map.
            pGraphCont = pMxd.FocusMap
            pGraphCont.AddElement(pGroupEl, 0)

            pActView = pMxd.FocusMap
            ' The whole visible extent is redrawn because the group's bounds were never
            ' accumulated.
            pActView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pActView.Extent)

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(132381), False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
        End Try

    End Sub

    ''' <summary>
    ''' Checks whether the Editor's current target layer fits a tool type. The Editor extension is
    ''' found by the CLSID string in resource 72920. Each tool key from the resource table maps to
    ''' an allowed set of shape types, and some keys also require Z values through ET_FCHasZ.
    ''' </summary>
    Public Function ETS_IsSuitableAll(ByVal sTyp As String) As Boolean
        'checks if the current layer of the Editor is suitable for the given tool

        Dim pFeatLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pFeatClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pUID As UID = New UID
        Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers
        Dim bSuitable As Boolean
        Dim pEdit As ESRI.ArcGIS.Editor.IEditor


        bSuitable = False

        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication

        Try
            pUID.Value = ReString(72920)
            pEdit = pApp.FindExtensionByCLSID(pUID)
            pEditLayers = pEdit

            pFeatLayer = pEditLayers.CurrentLayer
            ' With no current edit layer, such as when no edit session is running, the check
            ' returns False at once.
            If pFeatLayer Is Nothing Then

                ETS_IsSuitableAll = False
                Exit Function
            End If

            pFeatClass = pFeatLayer.FeatureClass
            If pFeatClass Is Nothing Then
                ETS_IsSuitableAll = False
                Exit Function
            End If

            ' A key that matches no case leaves bSuitable False. Key 10489 accepts any geometry
            ' type, and key 132513 accepts any type as long as the class has Z.
            Select Case sTyp
                Case ReString(132463)
                    If pFeatClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                        bSuitable = True
                    End If
                Case ReString(132468)
                    If pFeatClass.ShapeType = esriGeometryType.esriGeometryPolygon Then bSuitable = True
                Case ReString(132473)
                    If pFeatClass.ShapeType = esriGeometryType.esriGeometryPolygon Or pFeatClass.ShapeType = esriGeometryType.esriGeometryPolyline Then bSuitable = True
                Case ReString(132482)
                    If pFeatClass.ShapeType = esriGeometryType.esriGeometryPoint Then bSuitable = True
                Case ReString(10489)
                    bSuitable = True
                Case ReString(74703)
                    If pFeatClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                        If ET_FCHasZ(pFeatClass) Then bSuitable = True
                    End If
                Case ReString(74121)
                    If pFeatClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                        If ET_FCHasZ(pFeatClass) Then bSuitable = True
                    End If
                Case ReString(132489)
                    If pFeatClass.ShapeType = esriGeometryType.esriGeometryPolygon Or
                        pFeatClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                        If ET_FCHasZ(pFeatClass) Then bSuitable = True
                    End If
                Case ReString(132500)
                    If pFeatClass.ShapeType = esriGeometryType.esriGeometryPoint Or
                                pFeatClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                        If ET_FCHasZ(pFeatClass) Then bSuitable = True
                    End If
                Case ReString(73407)
                    If pFeatClass.ShapeType = esriGeometryType.esriGeometryPoint Then
                        If ET_FCHasZ(pFeatClass) Then bSuitable = True
                    End If
                Case ReString(132513)
                    If ET_FCHasZ(pFeatClass) Then bSuitable = True
            End Select

            ETS_IsSuitableAll = bSuitable

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(132522), False)
            ' Any failure, including a missing Editor extension, is logged and reported as not
            ' suitable.
            ETS_IsSuitableAll = False
        Finally
            pEdit = Nothing
            pFeatLayer = Nothing
            pFeatClass = Nothing
            pEditLayers = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Draws a text element anchored at pPoint. Unlike the other drawing routines, lColor is an
    ''' ArcObjects RGB value with red in the low byte. The default 255 is therefore pure red, while
    ''' &amp;HFF0000 here would be blue. Font size comes from iFontSize on the text symbol, not from
    ''' the StdFont.
    ''' </summary>
    Public Sub ETS_DrawText(ByVal pPoint As IPoint, ByVal sText As String, ByVal bMap As Boolean, ByVal sName As String,
                            Optional ByVal lColor As Integer = 255, Optional ByVal sFontName As String = "Arial", Optional ByVal iFontSize As Integer = 8,
                            Optional ByVal bBold As Boolean = False, Optional ByVal bItalic As Boolean = False, Optional ByVal bUnderline As Boolean = False)

        Dim pElement As IElement
        Dim pElementProperty As IElementProperties
        Dim pRGBColor As IRgbColor
        Dim pTextElement As ITextElement
        Dim pActView As IActiveView
        Dim pGraphCont As IGraphicsContainer
        Dim pTxtSymbol As ITextSymbol
        Dim pFont As stdole.IFontDisp
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document


        Try

            pRGBColor = New RgbColorClass
            ' Setting the RGB property unpacks the value as red + green×256 + blue×65536. For
            ' example, 65280 gives green 255.
            pRGBColor.RGB = lColor


            pTextElement = New TextElementClass
            pElement = pTextElement
            pElement.Geometry = pPoint
            pFont = New stdole.StdFont
            With pFont
                .Name = sFontName
                .Bold = bBold
                .Underline = bUnderline
                .Italic = bItalic

            End With
            pTxtSymbol = New TextSymbolClass
            With pTxtSymbol
                .Font = pFont
                .Color = pRGBColor
                .Size = iFontSize
                ' Left and bottom alignment put pPoint at the lower-left corner of the text.
                .HorizontalAlignment = esriTextHorizontalAlignment.esriTHALeft
                .VerticalAlignment = esriTextVerticalAlignment.esriTVABottom
            End With
            pTextElement.Symbol = pTxtSymbol
            ' Every text drawn here starts with the resource string 132557 before sText.
            pTextElement.Text = ReString(132557) & sText

            If bMap Then
                pActView = pMxd.FocusMap
                pGraphCont = pMxd.FocusMap
            Else
                pActView = pMxd.PageLayout
                pGraphCont = pMxd.PageLayout
            End If

            pElementProperty = pTextElement
            pElementProperty.Name = sName
            pGraphCont.AddElement(pElement, 0)
            ' Only the map view gets a partial refresh. Layout text appears at the next layout
            ' redraw.
            If bMap Then
                pActView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pActView.Extent)
            End If

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(132562), False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            pActView = Nothing
            pGraphCont = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Makes a text element from the caller's symbol and text and adds it to pGroupEl. No prefix is
    ''' added and no container or display is touched. A Nothing pPoint is not checked here.
    ''' </summary>
    Public Sub ETS_DrawText1(ByVal pPoint As IPoint, ByVal sText As String, ByVal bMap As Boolean, ByVal sName As String,
                         ByVal pTextSymbol As ITextSymbol, ByVal pGroupEl As IGroupElement)
        Dim pElement As IElement
        Dim pElementProperty As IElementProperties
        Dim pActView As IActiveView
        Dim pGraphCont As IGraphicsContainer
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document


        Try

            Dim pTextElement As ITextElement
            pTextElement = New TextElementClass
            pElement = pTextElement
            pElement.Geometry = pPoint
            pTextElement.Symbol = pTextSymbol
            pTextElement.Text = sText
            If bMap Then
                pActView = pMxd.FocusMap
                pGraphCont = pMxd.FocusMap
            Else
                pActView = pMxd.PageLayout
                pGraphCont = pMxd.PageLayout
            End If
            pElementProperty = pTextElement
            pElementProperty.Name = sName
            pGroupEl.AddElement(pElement)

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(132587), False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            pActView = Nothing
            pGraphCont = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Replaces every element whose Name is in grNames with a clone inside one new group. The
    ''' group's name is sElName followed by resource suffix 132614. Names are matched exactly, case
    ''' included, by List.Contains. The group is added even when nothing matched.
    ''' </summary>
    Public Sub ETS_GroupGraphicsByName(ByVal sElName As String, ByVal grNames As List(Of String), ByVal bMap As Boolean)
        'groups all graphic elements whose names are in grNames

        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document

        Dim pGC As IGraphicsContainer
        Dim pEleProps As IElementProperties
        Dim pElement As IElement
        Dim pActView As IActiveView

        Dim pEnv2 As IEnvelope

        Dim iCount As Integer

        Try

            If bMap Then
                pActView = pMxd.FocusMap
                pGC = pMxd.FocusMap
            Else
                pActView = pMxd.PageLayout
                pGC = pMxd.PageLayout
            End If


            pGC.Reset()
            pElement = pGC.Next

            pEnv2 = New EnvelopeClass

            iCount = 0

            Dim pClone As IClone
            Dim pGroupElement As IGroupElement = New GroupElementClass

            Do Until pElement Is Nothing
                iCount = iCount + 1
                pEleProps = pElement
                If (grNames.Contains(pEleProps.Name)) Then
                    pClone = pElement
                    ' The clone goes into the group because the original element is deleted from
                    ' the container on the next lines.
                    pGroupElement.AddElement(pClone.Clone)
                    ' The refresh area is built from the geometry envelopes of the moved elements,
                    ' so symbols drawn past their geometry may not be fully redrawn.
                    pEnv2.Union(pElement.Geometry.Envelope)
                    pGC.DeleteElement(pElement)
                End If
                pElement = pGC.Next
            Loop
            pEleProps = pGroupElement
            pEleProps.Name = sElName & ReString(132614)
            pGC.AddElement(pGroupElement, 0)

            pActView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnv2)

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(132627), False)
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            pActView = Nothing
            pGC = Nothing
            pElement = Nothing
            pEnv2 = Nothing
            pEleProps = Nothing
        End Try

    End Sub

    '***************Selected Graphics****************
    Public Function ETS_GetDefaultSymbol(ByVal sType As String) As ISymbol
        ' Returns the ArcMap document's default marker, line or fill symbol, chosen by resource
        ' key, through the document's IBasicDocumentDefaultSymbols interface. Any other key
        ' returns Nothing, and callers then give the new element a Nothing symbol.
        Dim pIBasicDocDefSym As IBasicDocumentDefaultSymbols
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document
        Dim pSymbol As ISymbol
        pSymbol = Nothing

        Try
            pIBasicDocDefSym = pMxd
            Select Case sType
                Case ReString(3047) 'Marker
                    pSymbol = pIBasicDocDefSym.MarkerSymbol
                Case ReString(3030) 'Line
                    pSymbol = pIBasicDocDefSym.LineSymbol
                Case ReString(3015) 'Fill
                    pSymbol = pIBasicDocDefSym.FillSymbol
            End Select
            ETS_GetDefaultSymbol = pSymbol

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(132674), False)
            ETS_GetDefaultSymbol = Nothing
        Finally
            pMxd = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works only on the focus map. It clones every selected graphic into one new group element,
    ''' deletes the originals and adds the group. It returns False when nothing is selected or an
    ''' error occurs.
    ''' </summary>
    Public Function ET_GroupSelectedGraphics() As Boolean
        'clones and deletes all selected graphics
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document
        Dim pMap As IMap = pMxd.FocusMap

        Dim pActView As IActiveView
        Dim pGraphCont As IGraphicsContainer
        Dim pElement As IElement

        Dim pClone As IClone
        Dim pGeom As IGeometry

        Dim pEnvelope As IEnvelope

        Dim lSelCount As Long
        Dim i As Long
        Dim pScreenDisplay As IScreenDisplay
        Dim pGraphCont2 As IGraphicsContainerSelect
        Dim pClone2 As IGroupElement

        Try

            pActView = pMap
            pScreenDisplay = pActView.ScreenDisplay
            pGraphCont = pMap
            pGraphCont2 = pMap
            pClone2 = New GroupElementClass

            lSelCount = pGraphCont2.ElementSelectionCount

            If lSelCount = 0 Then
                ET_GroupSelectedGraphics = False
                Exit Function
            End If
            ' The selection bounds are read before any deletion, because the deleted elements
            ' would no longer count toward them.
            pEnvelope = pGraphCont2.SelectionBounds(pScreenDisplay)

            For i = 0 To lSelCount - 1
                ' Index 0 is read on every pass, and the loop runs once per element counted
                ' beforehand. With 3 selected elements, three passes each take whichever element
                ' is first in the selection at that moment.
                pElement = pGraphCont2.SelectedElement(0)
                pClone = pElement
                pClone2.AddElement(pClone.Clone)
                pGraphCont.DeleteElement(pElement)
            Next i
            ' The group is added as a new element, so it is not itself selected afterwards.
            pGraphCont.AddElement(pClone2, 0)

            pActView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnvelope)
            ET_GroupSelectedGraphics = True

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(50132), False)
            ET_GroupSelectedGraphics = False
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            ArcGisHelpers.ET_ReleaseObject(pMap)
            pActView = Nothing
            pScreenDisplay = Nothing
            pGraphCont2 = Nothing
            pElement = Nothing
            pGeom = Nothing
            pEnvelope = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deletes every selected graphic on the focus map, using the same index-0 loop as
    ''' ET_GroupSelectedGraphics. It then redraws the whole view, not just the selection bounds. It
    ''' returns False when the selection is empty or an error occurs.
    ''' </summary>
    Public Function ET_DeleteSelectedGraphics() As Boolean
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document
        Dim pMap As IMap = pMxd.FocusMap

        Dim pActView As IActiveView
        Dim pGraphCont As IGraphicsContainer
        Dim pElement As IElement

        Dim pGeom As IGeometry

        Dim pEnvelope As IEnvelope

        Dim lSelCount As Long
        Dim i As Long
        Dim pScreenDisplay As IScreenDisplay
        Dim pGraphCont2 As IGraphicsContainerSelect

        Try
            pActView = pMap
            pScreenDisplay = pActView.ScreenDisplay
            pGraphCont = pMap
            pGraphCont2 = pMap

            lSelCount = pGraphCont2.ElementSelectionCount

            If lSelCount = 0 Then
                ET_DeleteSelectedGraphics = False
                Exit Function
            End If
            pEnvelope = pGraphCont2.SelectionBounds(pScreenDisplay)

            For i = 0 To lSelCount - 1
                pElement = pGraphCont2.SelectedElement(0)
                pGraphCont.DeleteElement(pElement)
            Next i
            pGraphCont = pMap
            ' A full Refresh redraws all phases, not only graphics.
            pActView.Refresh()
            ET_DeleteSelectedGraphics = True

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(50133), False)
            ET_DeleteSelectedGraphics = False
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            ArcGisHelpers.ET_ReleaseObject(pMap)
            pActView = Nothing
            pScreenDisplay = Nothing
            pGraphCont2 = Nothing
            pElement = Nothing
            pGeom = Nothing
            pEnvelope = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Counts the selected graphic elements of the focus map only. It returns 0 on error, so
    ''' callers cannot tell an error apart from an empty selection.
    ''' </summary>
    Public Function ET_CountSelectedGraphics() As Long
        Dim lSelCount As Long
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document
        Dim pMap As IMap = pMxd.FocusMap

        Try
            lSelCount = 0
            Dim pGraphCont As IGraphicsContainerSelect = pMap
            lSelCount = pGraphCont.ElementSelectionCount
            ET_CountSelectedGraphics = lSelCount

        Catch ex As Exception
            ET_WriteLogEntry(ex.Message & ET_GetVerString(), ReString(133217), False)
            ET_CountSelectedGraphics = 0
        Finally
            ArcGisHelpers.ET_ReleaseObject(pMxd)
            ArcGisHelpers.ET_ReleaseObject(pMap)
        End Try

    End Function

    ' Point on Surface labels: the same drawing as ETS_DrawText, ETS_DrawSymbol and ETS_IsSuitableAll.
    Public Sub PRIVALIN_DrawText(ByVal pPoint As IPoint, ByVal sText As String, ByVal bMap As Boolean, ByVal sName As String,
                                 ByVal lColor As Integer, ByVal sFontName As String, ByVal iFontSize As Integer,
                                 ByVal bBold As Boolean, ByVal bItalic As Boolean, ByVal bUnderline As Boolean)
        ' Every argument is passed through in order, so none of ETS_DrawText's defaults apply and
        ' the caller must supply all of them.
        ETS_DrawText(pPoint, sText, bMap, sName, lColor, sFontName, iFontSize, bBold, bItalic, bUnderline)
    End Sub

    Public Sub PRIVALIN_DrawSymbol(ByVal pPoint As IPoint, ByVal sName As String)
        ' sName is always passed through, so the element gets the caller's name and not the
        ' optional default.
        ETS_DrawSymbol(pPoint, sName)
    End Sub

    Public Function PRIVALIN_IsSuitableAll(ByVal sTyp As String) As Boolean
        ' The result is the same as ETS_IsSuitableAll's, including False on any error.
        Return ETS_IsSuitableAll(sTyp)
    End Function

    ' Opens the graphics selection dialog with the names of the focus map's graphic elements.
    Public Sub ETS_PopulateGraphicsDialog()
        ' Only elements with a non-empty name are listed. Names that occur more than once are
        ' listed once, in the order the container first returns them. There is no Try block, so
        ' errors here reach the caller. Show opens the form modelessly and returns at once.
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = ElevationTools.MxApplication
        Dim pMxd As IMxDocument = pApp.Document
        Dim pGC As IGraphicsContainer = pMxd.FocusMap
        Dim frmSelect As New SelectionForm
        pGC.Reset()
        Dim pElement As IElement = pGC.Next
        Do Until pElement Is Nothing
            Dim sName As String = CType(pElement, IElementProperties).Name
            If Not String.IsNullOrEmpty(sName) AndAlso Not frmSelect.NamesComboBox.Items.Contains(sName) Then
                frmSelect.NamesComboBox.Items.Add(sName)
            End If
            pElement = pGC.Next
        Loop
        frmSelect.Show()
    End Sub

    ' The module's hidden strings (EmbeddedResources).
    Private Function ReString(ByVal iID As Integer) As String
        ' All keys compared in Select Case and all log texts in this module go through this
        ' lookup. Changing an entry in the resource table changes which inputs those cases accept.
        Return EmbeddedResources.GetString(iID)
    End Function

End Module
End Namespace
