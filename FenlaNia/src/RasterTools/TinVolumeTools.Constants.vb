' Names, query parts and messages of the TIN volume tools (module imported by TinVolumeTools).
Imports ESRI.ArcGIS.Geometry

Namespace ETClasses
    Partial Friend Module ModDeclarations
        Friend Const m_ErrorLogFile As String = "TinVolumeTools"
        Friend Const c_sL_Code As String = "TinVolumeTools step "
        Friend Const c_sL_Str As String = ""
        ' Status that sends intermediate output to the temporary workspace (a folder under the temp path).
        Friend Const c_sP_AppendToLayer As String = "AppendToLayer"
        Friend Const c_sP_TempGDB As String = "ET_TempGDB"
        Friend Const c_sDef_Temp_Line As String = "TempLine"
        Friend Const c_sDef_Temp_TIN As String = "TempTIN"
        ' Shape types of the temporary classes.
        Friend Const c_sF_Polyline As String = "Polyline"
        Friend Const c_sF_Polygon As String = "Polygon"
        Friend Const c_sDef_Temp_Point_Feat As String = "Point"
        Friend Const c_sF_None As String = ""
        Friend Const c_sF_Status As String = "Status"
        Friend Const c_sF_BND_Z As String = "BND_Z"
        ' Where-clause parts; the T-string separators must not occur in a formatted number.
        Friend Const c_sQ_Dec As String = "."
        Friend Const c_sQ_Gr_Eq As String = " >= "
        Friend Const c_sQ_Le_Eq As String = " <= "
        Friend Const c_sQ_AND As String = " AND "
        Friend Const c_sQ_T_Des1 As String = ";"
        Friend Const c_sQ_T_Des2 As String = "|"
        Friend Const c_sMsgFeats As String = " features"
        Friend Const c_sMsgInProg As String = "Processing "
        Friend Const c_sMsgProcessingStatement As String = " of "
        Friend Const c_sMsgNoFeatures As String = "The input feature class has no features."
        Friend Const c_sMsgNoFIDField As String = "The surface has no BND_Z field."
        Friend Const c_sMsgUserBreak As String = "Cancelled by the user."
        Friend Const c_sMsgCreateFC As String = "Creating the output feature class"
        Friend Const c_sMsgCalcVol As String = "Calculating the volume"
        Friend Const c_sMsgIPTriangleLines As String = "Intersecting the triangle edges"
        Friend Const c_sMsgNodesPt As String = "Collecting the TIN nodes"
        Friend Const c_sMsgPathErrors As String = "Repairing the path"
        Friend Const c_sMsgSearchRad As String = "Searching the edges"
        Friend Const c_sMsgSearchRadSekundär As String = "Searching the edges (more than 1000)"
        Friend Const c_sMsgSearchRadLong As String = "Searching the edges (more than 10000, this takes a while)"
    End Module
End Namespace

Namespace RasterTools
Partial Module TinVolumeTools
    ' Polygon around a line (or point) buffered by dConv * dFactor.
    Public Function ET_PolygonFromLineZBuffer(ByVal pGeometry As IGeometry, ByVal dConv As Double, ByVal dFactor As Double) As IPolygon
        Return CType(CType(pGeometry, ITopologicalOperator).Buffer(dConv * dFactor), IPolygon)
    End Function
End Module
End Namespace
