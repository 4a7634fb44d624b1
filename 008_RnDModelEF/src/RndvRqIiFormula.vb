' Maps a formula row keyed by ID, RQ, IC, ICNODE and IINODE and marks it as IHasSequence;
' RnDConnection.GetStringFunction builds its text form.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Public Class RndvRqIiFormula
    Inherits BaseEntity
    Implements IEntity, IEventRules, IHasSequence

#Region "PROPERTIES"
    <EntityKey(1)>
    Public Property ID As Decimal

    <EntityKey(2)>
    Public Property RQ As Decimal

    <EntityKey(3)>
    Public Property IC As Decimal

    <EntityKey(4)>
    Public Property ICNODE As Decimal

    <EntityKey(5)>
    Public Property IINODE As Decimal
    ''' <summary>
    ''' IDENTIFIER and CALC_FORMULA are the only non-key values, and both are strings that may be
    ''' Nothing.
    ''' </summary>
    Public Property IDENTIFIER As String
    Public Property CALC_FORMULA As String
#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
