Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
Partial Public Class frmETS_Profile
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' sDisplayType is the window's display type (DisplayType): a profile window by default, the
    ''' orientation profile type for visibility profiles.
    ''' </summary>
    Public Sub New(Optional ByVal sDisplayType As String = ETS_Constants.Profile)
        InitializeComponent()
        _profileType = sDisplayType
        ' The stepping toolbar belongs to a cross-section; CrossSectionClick shows it.
        AnimationToolStrip.Visible = False
        ConfigureTreeList()
        AddHandler Load, AddressOf SetOwnerWindow
        AddHandler Load, AddressOf ResizeChartPanel
        AddHandler FormClosing, AddressOf SaveOnFormClosing
    End Sub

    ''' <summary>
    ''' Legend rows under a chart entry: one per graph definition of a point layer, else the entry's
    ''' own legend image. Child rows have an empty type.
    ''' </summary>
    Private Function treeGetChildren(ByVal pObj As Object) As IEnumerable
        Dim pLayerDef As ZalsaZo.layerDef = CType(pObj, ZalsaZo.layerDef)
        Dim lstChildren As New List(Of ZalsaZo.layerDef)
        Dim pSinglePoint As ZalsaZo.pPoint = Nothing
        If cControl.ColProfiles.Contains(pLayerDef.pName) Then pSinglePoint = TryCast(cControl.ColProfiles(pLayerDef.pName), ZalsaZo.pPoint)
        If pSinglePoint IsNot Nothing AndAlso pSinglePoint.definitionList IsNot Nothing AndAlso pSinglePoint.definitionList.Count > 0 Then
            For Each pDef As ZalsaZo.graphDefinition In pSinglePoint.definitionList
                lstChildren.Add(New ZalsaZo.legendDef(pDef.pLabel, String.Empty, pDef.pImage))
            Next
        Else
            lstChildren.Add(New ZalsaZo.legendDef(String.Empty, String.Empty, pLayerDef.pImage))
        End If
        Return lstChildren
    End Function

    ''' <summary>
    ''' Cross-section stepping: the cross line of length StartDistance, square to ProfileLine at
    ''' ProfileOffset along it and centred there, replaces the drawn one and is profiled.
    ''' </summary>
    Private Sub ET_Refresh_Profile()
        Try
            Dim pLine As IPolyline = AppGlobals.ProfileLine
            If pLine Is Nothing OrElse pLine.Length = 0 Then Exit Sub
            Dim dAt As Double = Math.Min(Math.Max(AppGlobals.ProfileOffset, 0), pLine.Length)
            ' The direction of the line at the offset, from two points a little before and after it.
            Dim dNear As Double = pLine.Length / 1000
            Dim pBefore As IPoint = New PointClass, pAfter As IPoint = New PointClass, pAt As IPoint = New PointClass
            pLine.QueryPoint(esriSegmentExtension.esriNoExtension, Math.Max(dAt - dNear, 0), False, pBefore)
            pLine.QueryPoint(esriSegmentExtension.esriNoExtension, Math.Min(dAt + dNear, pLine.Length), False, pAfter)
            pLine.QueryPoint(esriSegmentExtension.esriNoExtension, dAt, False, pAt)
            Dim dDeltaX As Double = pAfter.X - pBefore.X, dDeltaY As Double = pAfter.Y - pBefore.Y
            Dim dLen As Double = Math.Sqrt(dDeltaX * dDeltaX + dDeltaY * dDeltaY)
            If dLen = 0 Then Exit Sub
            Dim dHalf As Double = AppGlobals.StartDistance / 2
            ' From the left of the line to its right.
            Dim pFrom As IPoint = New PointClass, pTo As IPoint = New PointClass
            pFrom.PutCoords(pAt.X - dDeltaY / dLen * dHalf, pAt.Y + dDeltaX / dLen * dHalf)
            pTo.PutCoords(pAt.X + dDeltaY / dLen * dHalf, pAt.Y - dDeltaX / dLen * dHalf)
            Dim pCross As IPointCollection = New PolylineClass
            pCross.AddPoint(pFrom)
            pCross.AddPoint(pTo)
            Dim pResultLine As IPolyline = CType(pCross, IPolyline)
            pResultLine.SpatialReference = pLine.SpatialReference

            MapDrawingHelpers.ETS_DeleteGraphicElements("CrosSectionProfile", True, False)
            MapDrawingHelpers.ETS_DrawPolyline(pResultLine, True, "CrosSectionProfile", 16711680, 1, 0)
            MapDrawingHelpers.ETS_DrawPoint(pResultLine.FromPoint, True, "CrosSectionProfile", 2, 65280, 0)
            MapDrawingHelpers.ETS_DrawPoint(pResultLine.ToPoint, True, "CrosSectionProfile", 2, 16711680, 0)

            bAnimation = True
            newProfile(pResultLine)
        Catch ex As Exception
            LogFile.ET_WriteLogEntry(ex.Message & ArcGisHelpers.ET_GetVerString(), Me.Name & ".ET_Refresh_Profile", False)
        End Try
    End Sub

End Class
End Namespace
