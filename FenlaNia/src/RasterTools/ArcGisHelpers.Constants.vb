' Constants of ArcGisHelpers and the version text they report.
Namespace RasterTools

    Partial Module ArcGisHelpers

        Private Const conClassName As String = "ArcGisHelpers"
        Private Const cTNotAvailable As String = "n/a"
        Private Const cTUnknownCoord As String = "UNKNOWN"
        ' Typed by the user in numeric text boxes: the minus sign (see ET_CheckInteger/ET_CheckReal).
        Private Const cNULLSTRING As String = "-"
        Private Const cFALLOWEDCHARS As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789_"
        Private Const cQUOTE As String = """"
        Private Const cSPACE As String = " "
        Private Const cSEMICO As String = ";"
        Private Const cBROWSEREXE As String = "http\shell\open\command"
        Private Const cEXE As String = ".exe"
        Private Const cMAILTO As String = "mailto:"
        Private Const cQMARK As String = "?"
        Private Const cSUBJECT As String = "subject="
        Private Const cAND As String = "&"
        Private Const cBODY As String = "body="
        Private Const cGEOCS As String = "GEOGCS"
        Private Const cPROJCS As String = "PROJCS"
        ' Spatial relations understood by ET_CountFeaturesSpatialy / ET_FindFeaturesSpatialy.
        Private Const cINTERSECT As String = "INTERSECT"
        Private Const cTOUCH As String = "TOUCH"
        Private Const cOVERLAP As String = "OVERLAP"
        Private Const cCROSS As String = "CROSS"
        Private Const cINSIDE As String = "INSIDE"
        Private Const cOUTSIDE As String = "OUTSIDE"
        ' Output area units of ET_ConvertAreaUnits, named after the square metres each holds.
        Private Const cSQMETERS As String = "Square Meters"
        Private Const cSQKILOMETERS As String = "Square Kilometers"
        Private Const cHECTARES As String = "Hectares"
        Private Const cSQFEET As String = "Square Feet"
        Private Const cSQMILES As String = "Square Miles"
        Private Const cACRES As String = "Acres"
        Private Const cSQYARDS As String = "Square Yards"
        Private Const cDECARES As String = "Decares"
        Private Const cARES As String = "Ares"

        ' Version of this assembly, as shown by ET_GetVerString.
        Private Function ET_GetAutorVersion() As String
            Return Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        End Function

    End Module

End Namespace
