' Functions (G–Z) the wizards, tools and helper classes call unqualified.
Imports System.IO
Imports System.Security.Cryptography

Namespace RasterTools
    Friend Module NamedHelpers2

        ' Key filters of numeric text boxes: True rejects the key (see ArcGisHelpers.ET_KeyPress).
        Friend Function IsNotNumberInput(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ArcGisHelpers.ET_KeyPress(tBox, ch, bMinus)
        End Function
        Friend Function Prj_OnlyNumbersWithDot(ByVal tBox As TextBox, ByVal ch As Char, ByVal bMinus As Boolean) As Boolean
            Return ArcGisHelpers.ET_KeyPress(tBox, ch, bMinus)
        End Function

        ' IXLABEXPointStatistics: the licence checks refuse; the notice goes to the user.
        Friend Function LicenseAvail() As Boolean
            Return False
        End Function
        Friend Function MakeGo(Optional ByVal code As Object = Nothing) As Boolean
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
        Friend Function GetAspectDirection(ByVal aspect As Double) As String
            If aspect < 0 Then Return "FLAT"
            Dim names() As String = {"N", "NE", "E", "SE", "S", "SW", "W", "NW"}
            Return names(CInt(Math.Floor(((aspect + 22.5) Mod 360) / 45)) Mod 8)
        End Function

        ' Bearing in degrees clockwise from north, from (x1, y1) to (x2, y2).
        Friend Function GetBearingAngle(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Double
            Dim d As Double = Math.Atan2(x2 - x1, y2 - y1) * 180 / Math.PI
            Return If(d < 0, d + 360, d)
        End Function

        ' TripleDesCipher: the SHA-1 hash of a key, cut or zero-padded to the byte length asked for.
        Friend Function HashToLength(ByVal key As String, ByVal length As Integer) As Byte()
            Using sha As New SHA1CryptoServiceProvider
                Dim hash() As Byte = sha.ComputeHash(System.Text.Encoding.Unicode.GetBytes(key))
                ReDim Preserve hash(length - 1)
                Return hash
            End Using
        End Function

        ' frmETG_PolygonZToESRITinWizard: the same work as the PolygonZ to Esri TIN tool.
        Friend Function Tin_CreateFeatureToTin(ByVal pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal sOutTin As String, ByRef sMsg As String) As ESRI.ArcGIS.Geodatabase.ITin
            Return ConversionFlags.PolygonFCToTIN(pFC, sOutTin, sMsg)
        End Function

    End Module

    ' EmbeddedAssemblyLoader: reads a resource stream to its end.
    Friend Module NoOpHelper
        Friend Function StreamToByteArray(ByVal s As Stream) As Byte()
            Using ms As New MemoryStream
                s.CopyTo(ms)
                Return ms.ToArray()
            End Using
        End Function
    End Module
End Namespace
