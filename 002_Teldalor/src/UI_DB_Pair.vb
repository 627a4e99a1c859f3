''' <summary>
''' Bundles a GetDBData.MeasureType with an integer UI index and two strings, copied by value on
''' assignment.
''' </summary>
Public Structure UI_DB_Pair
#Region "structure"
    Public type As GetDBData.MeasureType
    Public UI_index As Int32
    Public DB_Value As String
    Public index_String As String
#End Region
End Structure
