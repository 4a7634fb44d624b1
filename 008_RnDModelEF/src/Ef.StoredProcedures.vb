''' <summary>
''' Plain data classes with no logic, each mirroring the rows of one stored-procedure result set
''' with one property per column. Nullable types mark the columns that may come back empty, and
''' non-nullable ones the columns each row must supply.
''' </summary>
Public Class RndfGetRpList_Result
    Public Property RP As Decimal?
    Public Property VERSION As Decimal?
    Public Property RP_TP As String
    Public Property SEQ As Decimal?
    Public Property TK As Decimal?
    Public Property TK_VERSION As Decimal?
    Public Property SHORT_DESC As String
    Public Property DESCRIPTION As String
    Public Property EFFECTIVE_FROM As DateTimeOffset?
    Public Property EFFECTIVE_TILL As DateTimeOffset?
    Public Property LOG_HS As String
    Public Property ALLOW_MODIFY As String
    Public Property ACTIVE As String
    Public Property LC As Decimal?
    Public Property LC_VERSION As Decimal?
    Public Property SS As Decimal?
    Public Property AR As String
    Public Property VISIBLE As String
    ''' <summary>
    ''' UNIQUE_ID is the only non-nullable member of this class, so a result row with a null there
    ''' cannot be loaded into it.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal
End Class
''' <summary>
''' This class and RndfGetUsTkPrefList_Result have identical columns but stay separate types, one
''' per procedure.
''' </summary>
Public Class RndfGetUsLyPrefList_Result
    Public Property PREF_NAME As String
    Public Property PREF_VALUE As String
    Public Property APPLICABLE_OBJ As String
    Public Property CATEGORY As String
    Public Property DESCRIPTION As String
End Class
Public Class RndfGetUsTkPrefList_Result
    Public Property PREF_NAME As String
    Public Property PREF_VALUE As String
    Public Property APPLICABLE_OBJ As String
    Public Property CATEGORY As String
    Public Property DESCRIPTION As String
End Class

''' <summary>
''' Unlike the classes above, most columns here are non-nullable, so rows must supply them.
''' </summary>
Public Class RndprBomTree_Result
    Public Property BomLevel As Integer
    Public Property Path As String
    Public Property Parent As Decimal?
    Public Property ParentRevision As Decimal?
    Public Property ParentPlant As Decimal?
    Public Property ALTERNATIVE As Decimal
    Public Property BOM_USAGE As Decimal
    Public Property SP As Decimal
    ''' <summary>
    ''' SP_VERSION is nullable even though SP is not.
    ''' </summary>
    Public Property SP_VERSION As Decimal?
    Public Property LO As Decimal
    Public Property COMPONENT_ALTERNATIVE As Decimal
    Public Property ITEM_NUMBER As Decimal
    ''' <summary>
    ''' IsRecursive is a real Boolean, while IsAccessible is kept as the raw string the procedure
    ''' returns.
    ''' </summary>
    Public Property IsRecursive As Boolean
    Public Property IsAccessible As String
End Class
