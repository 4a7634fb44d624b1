Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvFmMatHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    Public Sub New()
    End Sub
    ''' <summary>
    ''' RQ and UNIQUE_ID, in this key order, identify the entry.
    ''' </summary>
    <EntityKey(1)>
    Public Property RQ As Decimal
    <EntityKey(2)>
    Public Property UNIQUE_ID As Decimal

    Public Property WHO As Decimal
    Public Property WHO_DESCRIPTION As String
    Public Property WHAT As String
    Public Property WHAT_DESCRIPTION As String
    ''' <summary>
    ''' DateTimeOffset keeps the offset the change was logged with.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset
    Public Property WHY As String

    Public Property TR_SEQ As Decimal
    Public Property EV_SEQ As Decimal
    Public Property DETAILS As String
    ''' <summary>
    ''' Nullable: a row may carry no language.
    ''' </summary>
    Public Property LANG_ID As Decimal?

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
