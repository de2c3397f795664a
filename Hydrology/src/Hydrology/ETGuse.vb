Namespace ETSCommonApp
''' <summary>
''' The product's licence in use. No licence key exists, so none is ever held.
''' </summary>
Public Class ETGuse
    ''' <summary>
    ''' Gives a held licence back; False, since none is held.
    ''' </summary>
    Public Function ReleaseLicense() As Boolean
        Return False
    End Function
End Class
End Namespace
