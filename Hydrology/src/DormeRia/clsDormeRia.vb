Namespace DormeRia
''' <summary>
''' Message texts and SQL pieces of the layer classes. ETM_ValueField_Z is the value-field name
''' that asks for the geometry's own Z instead of an attribute.
''' </summary>
Public Class clsDormeRia
    Public Const ETM_LayerOpenError As String = "The layer could not be opened."
    Public Const ETM_FileOpen_NoInterpreteLayer As String = "The file holds no readable layer."
    Public Const ETM_PriorFieldNameInvalid As String = "The priority field name is not valid."
    Public Const ETM_Error_General As String = "Error: the field is not valid."
    Public Const ETM_Err_WrongFieldName As String = "Wrong field name"
    Public Const ETM_FieldIndexError As String = "Field index error"
    Public Const ETM_Panic_WrongFieldType As String = "Error: the field type is not supported."
    Public Const ETM_ValueField_Z As String = "Z"
    Public Const ETM_SQL_Order_PreZ As String = "SELECT * FROM "
    Public Const ETM_SQL_Order_PoZ As String = " ORDER BY "
    Public Const ETM_SQL_getMaxVal As String = "SELECT MAX("
    Public Const ETM_SQL_getMinVal As String = "SELECT MIN("
    Public Const ETM_SQL_FormExpr_Layername As String = ") FROM "
End Class
End Namespace
