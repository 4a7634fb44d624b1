' Maps an IStandardAuditEntity record (who, what, when, why, sequence numbers and details) under
' the three-part key WF, IC, ICNODE. It has the same fields as RndvWfHs, with IC and ICNODE added
' to the key.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvWfIcHs
    Inherits BaseEntity
    Implements IEntity, IStandardAuditEntity

    ''' <summary>
    ''' Key positions 1 to 3 are WF, IC, ICNODE, the same order RndvWfIcHsDetails uses.
    ''' </summary>
    <EntityKey(1)>
    Public Property WF As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal

    Public Property WHO As Decimal Implements IStandardAuditEntity.WHO

    Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION

    Public Property WHAT As String Implements IStandardAuditEntity.WHAT

    Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION

    Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE

    Public Property WHY As String Implements IStandardAuditEntity.WHY

    Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ

    Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS

    ''' <summary>
    ''' The only nullable field, since the Decimal fields above default to 0.
    ''' </summary>
    Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
