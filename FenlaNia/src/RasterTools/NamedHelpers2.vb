' Functions (G–Z) the wizards, tools and helper classes call unqualified.
Imports System.IO
Imports System.Security.Cryptography

Namespace RasterTools
    Friend Module NamedHelpers2

        ' Key filters of numeric text boxes: True rejects the key (see ArcGisHelpers.ET_KeyPress).
        Friend Function IsNotNumberInput(ByVal txtBox As TextBox, ByVal cKey As Char, ByVal bMinus As Boolean) As Boolean
            Return ArcGisHelpers.ET_KeyPress(txtBox, cKey, bMinus)
        End Function
        Friend Function Prj_OnlyNumbersWithDot(ByVal txtBox As TextBox, ByVal cKey As Char, ByVal bMinus As Boolean) As Boolean
            Return ArcGisHelpers.ET_KeyPress(txtBox, cKey, bMinus)
        End Function

        ' IXLABEXPointStatistics: the licence checks refuse; the notice goes to the user.
        Friend Function LicenseAvail() As Boolean
            Return False
        End Function
        Friend Function MakeGo(Optional ByVal oCode As Object = Nothing) As Boolean
            Return False
        End Function
        Friend Function SetUsrMsg(ByVal sMsg As String) As Boolean
            Return ArcGisHelpers.ETSShowLicenseMessage(sMsg)
        End Function
        Friend Sub GpInitialize()
            ArcGisHelpers.StartTool()
        End Sub

        ' The statistic named by the output's base name, in capitals ("PERCENTILE", "HISTOGRAM"), without the bin
        ' count a histogram name may end in ("histogram12"); empty when the name is empty or not a valid path.
        Friend Function ParseName(ByVal sName As String) As String
            Try
                Return Path.GetFileNameWithoutExtension(WorkspaceTypeResolver.RemoveQuotes(sName)).ToUpperInvariant().TrimEnd("0123456789".ToCharArray())
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ' Compass direction of an aspect in degrees clockwise from north; a negative aspect is flat.
        Friend Function GetAspectDirection(ByVal dAspect As Double) As String
            If dAspect < 0 Then Return "FLAT"
            Dim sNames() As String = {"N", "NE", "E", "SE", "S", "SW", "W", "NW"}
            Return sNames(CInt(Math.Floor(((dAspect + 22.5) Mod 360) / 45)) Mod 8)
        End Function

        ' Bearing in degrees clockwise from north, from (dX1, dY1) to (dX2, dY2).
        Friend Function GetBearingAngle(ByVal dX1 As Double, ByVal dY1 As Double, ByVal dX2 As Double, ByVal dY2 As Double) As Double
            Dim dBearing As Double = Math.Atan2(dX2 - dX1, dY2 - dY1) * 180 / Math.PI
            If dBearing < 0 Then Return dBearing + 360
            Return dBearing
        End Function

        ' TripleDesCipher: the SHA-1 hash of a key, cut or zero-padded to the byte length asked for.
        Friend Function HashToLength(ByVal sKey As String, ByVal iLength As Integer) As Byte()
            Using pSHA As New SHA1CryptoServiceProvider
                Dim aHash() As Byte = pSHA.ComputeHash(System.Text.Encoding.Unicode.GetBytes(sKey))
                ReDim Preserve aHash(iLength - 1)
                Return aHash
            End Using
        End Function

        ' frmETG_PolygonZToESRITinWizard: the same work as the PolygonZ to Esri TIN tool.
        Friend Function Tin_CreateFeatureToTin(ByVal pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal sOutTin As String, ByRef sMsg As String) As ESRI.ArcGIS.Geodatabase.ITin
            Return ConversionFlags.PolygonFCToTIN(pFC, sOutTin, sMsg)
        End Function

    End Module

    ' EmbeddedAssemblyLoader: reads a resource stream to its end.
    Friend Module NoOpHelper
        Friend Function StreamToByteArray(ByVal pStream As Stream) As Byte()
            Using pMemory As New MemoryStream
                pStream.CopyTo(pMemory)
                Return pMemory.ToArray()
            End Using
        End Function
    End Module
End Namespace
