' Entity class for one column row, keyed by SH and FM as key parts 1 and 2, with a navigation
' property back to its parent RndvFbSheet.
Imports RnD.Common
Imports RnD.Common.Interfaces

Public Class RndvFbSheetColumn
    Inherits BaseEntity
    Implements IEntity
    Implements IHasSequence

    Public Sub New()

    End Sub

    <Attributes.EntityKey(1)>
    Public Property SH As Decimal
    <Attributes.EntityKey(2)>
    Public Property FM As Decimal
    Public Property RQ As Decimal
    Public Property MAT_UNIQUE_ID As Decimal
    Public Property SHORT_DESCRIPTION As String
    Public Property COL As Decimal
    ''' <summary>
    ''' Overridable so Entity Framework can put a lazy-loading proxy in place of the parent sheet.
    ''' </summary>
    Public Overridable Property RndvFbSheet As RndvFbSheet
    Public Overrides Function ToString() As String
        Return GetStringFunction(Me)
    End Function
End Class
