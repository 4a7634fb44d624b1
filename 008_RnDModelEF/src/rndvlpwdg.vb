' Entity placing a WDG on an LP under a two-part key, with optional span and position integers. It
' has overridable navigation properties to the matching RndvWdg and RndvLp rows.
Imports RnD.Common

Public Class RndvLpWdg
    Inherits BaseEntity
    Implements IEntity

    <Attributes.EntityKey(1)>
    Public Property WDG As Decimal

    <Attributes.EntityKey(2)>
    Public Property LP As Decimal

    ''' <summary>
    ''' Each of these four placement values may be Nothing.
    ''' </summary>
    Public Property COLUMN_SPAN As System.Nullable(Of Integer)
    Public Property ROW_SPAN As System.Nullable(Of Integer)
    Public Property POSITION_X As System.Nullable(Of Integer)
    Public Property POSITION_Y As System.Nullable(Of Integer)

    Public Overridable Overloads Property RndvWdg As RndvWdg

    Public Overridable Overloads Property RndvLp As RndvLp


    Public Overrides Function ToString() As String

        Return GetStringFunction(Me)
    End Function
End Class
