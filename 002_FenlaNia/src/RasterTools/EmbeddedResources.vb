Namespace RasterTools

    ''' <summary>
    ''' The product's hidden strings. Their table is not part of the sources, so every accessor
    ''' returns String.Empty; there is no table and no decoder here.
    ''' </summary>
    Friend Module EmbeddedResources

        Friend Function GetString(ByVal id As Integer) As String
            Return String.Empty
        End Function

        Friend Function aex(ByVal id As Integer) As String
            Return GetString(id)
        End Function

        Friend Function LoadResString(ByVal id As Integer) As String
            Return GetString(id)
        End Function

        Friend Function GetText(ByVal id As Integer) As String
            Return GetString(id)
        End Function

        Friend Function GetResourceString(ByVal id As Integer) As String
            Return GetString(id)
        End Function

        Friend Function GetDictionaryValue(ByVal id As Integer) As String
            Return GetString(id)
        End Function

        Friend Function LoadFenlaNiaLanguageString(ByVal id As Integer) As String
            Return GetString(id)
        End Function

        Friend Function GetDescription(ByVal id As Integer) As String
            Return GetString(id)
        End Function

        Friend Function msg(ByVal id As Integer) As String
            Return GetString(id)
        End Function

        Friend Function LocalizeString(ByVal id As Integer) As String
            Return GetString(id)
        End Function

        Friend Function GetSTR(ByVal id As Integer) As String
            Return GetString(id)
        End Function

        Friend Function GetAString(ByVal id As Integer) As String
            Return GetString(id)
        End Function

        Friend Function ac_GetMsg(ByVal id As Integer) As String
            Return GetString(id)
        End Function

        Friend Function ET_Msg(ByVal id As Integer) As String
            Return GetString(id)
        End Function

        Friend Function ET_Language_String(ByVal id As Integer) As String
            Return GetString(id)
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
