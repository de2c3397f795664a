Imports ESRI.ArcGIS.Geometry
Imports RasterTools

Namespace FenlaNia
Partial Public Class frmETS_Profile
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' displayType is the window's display type (DisplayType): a profile window by default, the
    ''' orientation profile type for visibility profiles.
    ''' </summary>
    Public Sub New(Optional ByVal displayType As String = ETS_Constants.Profile)
        InitializeComponent()
        _profileType = displayType
        ' The stepping toolbar belongs to a cross-section; CrossSectionClick shows it.
        TreeToolStrip.Visible = False
        ConfigureTreeList()
        AddHandler Load, AddressOf SetOwnerWindow
        AddHandler Load, AddressOf ResizeChartPanel
        AddHandler FormClosing, AddressOf SaveOnFormClosing
    End Sub

    ''' <summary>
    ''' Legend rows under a chart entry: one per graph definition of a point layer, else the entry's
    ''' own legend image. Child rows have an empty type.
    ''' </summary>
    Private Function treeGetChildren(ByVal a As Object) As IEnumerable
        Dim lyrObj As ZalsaZo.layerDef = CType(a, ZalsaZo.layerDef)
        Dim children As New List(Of ZalsaZo.layerDef)
        Dim singlePoint As ZalsaZo.pPoint = Nothing
        If cControl.ColProfiles.Contains(lyrObj.pName) Then singlePoint = TryCast(cControl.ColProfiles(lyrObj.pName), ZalsaZo.pPoint)
        If singlePoint IsNot Nothing AndAlso singlePoint.definitionList IsNot Nothing AndAlso singlePoint.definitionList.Count > 0 Then
            For Each d As ZalsaZo.graphDefinition In singlePoint.definitionList
                children.Add(New ZalsaZo.legendDef(d.pLabel, String.Empty, d.pImage))
            Next
        Else
            children.Add(New ZalsaZo.legendDef(String.Empty, String.Empty, lyrObj.pImage))
        End If
        Return children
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
            Dim dx As Double = pAfter.X - pBefore.X, dy As Double = pAfter.Y - pBefore.Y
            Dim dLen As Double = Math.Sqrt(dx * dx + dy * dy)
            If dLen = 0 Then Exit Sub
            Dim dHalf As Double = AppGlobals.StartDistance / 2
            ' From the left of the line to its right.
            Dim pFrom As IPoint = New PointClass, pTo As IPoint = New PointClass
            pFrom.PutCoords(pAt.X - dy / dLen * dHalf, pAt.Y + dx / dLen * dHalf)
            pTo.PutCoords(pAt.X + dy / dLen * dHalf, pAt.Y - dx / dLen * dHalf)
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
