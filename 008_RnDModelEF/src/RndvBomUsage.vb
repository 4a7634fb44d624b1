' A lookup of bill-of-materials usages, keyed by BOM_USAGE, with its related header rows.
Imports RnD.Common
Partial Public Class RndvBomUsage
    Inherits BaseEntity
    Implements IEntity

    <Attributes.EntityKey(1)>
    Public Property BOM_USAGE As Decimal
    Public Property SHORT_DESC As String

    ''' <summary>
    ''' The collection starts as an empty HashSet, so a new instance never returns Nothing here.
    ''' </summary>
    Public Overridable Property RndvBomHeader As ICollection(Of RndvBomHeader) = New HashSet(Of RndvBomHeader)

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
'-- eof
