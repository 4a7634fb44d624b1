' Maps a standard audit row for one GR key: who acted, what was done, when, why, and in which
' transaction and event. Every member except GR implements IStandardAuditEntity, so the row can be
' handled through that interface without knowing its concrete type.
Imports Microsoft.VisualBasic
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Public Class RndvGrHs
    Inherits BaseEntity
    Implements IEntity,
               IStandardAuditEntity

#Region "Properties"

    <EntityKey(1)>
    Public Property GR As Decimal

    Public Property WHO As Decimal _
        Implements IStandardAuditEntity.WHO

    Public Property WHO_DESCRIPTION As String _
        Implements IStandardAuditEntity.WHO_DESCRIPTION

    Public Property WHAT As String _
        Implements IStandardAuditEntity.WHAT

    Public Property WHAT_DESCRIPTION As String _
        Implements IStandardAuditEntity.WHAT_DESCRIPTION

    ''' <summary>
    ''' DateTimeOffset keeps the time zone offset together with the log time.
    ''' </summary>
    Public Property LOGDATE As DateTimeOffset _
        Implements IStandardAuditEntity.LOGDATE

    Public Property WHY As String _
        Implements IStandardAuditEntity.WHY

    Public Property TR_SEQ As Decimal _
        Implements IStandardAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal _
        Implements IStandardAuditEntity.EV_SEQ

    Public Property DETAILS As String _
        Implements IStandardAuditEntity.DETAILS

    ''' <summary>
    ''' This is nullable, so a row may carry no language id.
    ''' </summary>
    Public Property LANG_ID As Decimal? _
        Implements IStandardAuditEntity.LANG_ID

#End Region

#Region "Functions"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class
