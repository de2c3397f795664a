Namespace RasterTools

    ''' <summary>
    ''' The product's hidden strings. Their table is not part of the sources, so every accessor
    ''' returns String.Empty; there is no table and no decoder here.
    ''' </summary>
    Friend Module EmbeddedResources

        Friend Function GetString(ByVal iID As Integer) As String
            Return String.Empty
        End Function

        Friend Function aex(ByVal iID As Integer) As String
            Return GetString(iID)
        End Function

        Friend Function LoadResString(ByVal iID As Integer) As String
            Return GetString(iID)
        End Function

        Friend Function GetText(ByVal iID As Integer) As String
            Return GetString(iID)
        End Function

        Friend Function GetResourceString(ByVal iID As Integer) As String
            Return GetString(iID)
        End Function

        Friend Function GetDictionaryValue(ByVal iID As Integer) As String
            Return GetString(iID)
        End Function

        Friend Function LoadFenlaNiaLanguageString(ByVal iID As Integer) As String
            Return GetString(iID)
        End Function

        Friend Function GetDescription(ByVal iID As Integer) As String
            Return GetString(iID)
        End Function

        Friend Function msg(ByVal iID As Integer) As String
            Return GetString(iID)
        End Function

        Friend Function LocalizeString(ByVal iID As Integer) As String
            Return GetString(iID)
        End Function

        Friend Function GetSTR(ByVal iID As Integer) As String
            Return GetString(iID)
        End Function

        Friend Function GetAString(ByVal iID As Integer) As String
            Return GetString(iID)
        End Function

        Friend Function ac_GetMsg(ByVal iID As Integer) As String
            Return GetString(iID)
        End Function

        Friend Function ET_Msg(ByVal iID As Integer) As String
            Return GetString(iID)
        End Function

        Friend Function ET_Language_String(ByVal iID As Integer) As String
            Return GetString(iID)
        End Function

        ' Named hidden strings of the profile export (frmETS_SaveNewLayer).
        Friend ReadOnly Property ETS_F_STATION As String = String.Empty
        Friend ReadOnly Property ETS_GT_POINT As String = String.Empty
        Friend ReadOnly Property ETS_GT_POLYLINE As String = String.Empty
        Friend ReadOnly Property ETS_MSG_051_Added As String = String.Empty
        Friend ReadOnly Property ETS_MSG_NewLayerAdded As String = String.Empty
        Friend ReadOnly Property ETS_MSG_UnexpectedError As String = String.Empty
        Friend ReadOnly Property ETS_POINT_LAYER As String = String.Empty
        Friend ReadOnly Property ETS_T_SAVERESULTAS As String = String.Empty

    End Module

End Namespace
