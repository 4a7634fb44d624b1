Imports RnD.Model.EF.Attributes


''' <summary>
''' Represents the entity-type RndvWdgTkShortcutExpression which maps to the view/table-type RND.RNDV_WDG_TK_SHORTCUT_EXPR
''' </summary>
Public Class RndvWdgTkShortcutExpression
    Inherits BaseEntity
    Implements Common.IEntity
#Region "Columns"

    ''' <summary>
    ''' WDG is the only key column, so each row holds one expression per WDG value.
    ''' </summary>
    <EntityKey(1)>
    Public Property WDG As Decimal

    Public Property [EXPR] As String
#End Region

    ''' <summary>
    ''' The text form comes from the shared connection helper, not from these properties.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
