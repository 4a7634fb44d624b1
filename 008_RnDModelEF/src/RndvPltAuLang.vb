' Per-language text value row keyed by PT, VERSION, AU, AUSEQ and the language id. Unlike the PL
' language rows, it implements IAuditable itself and carries its own WHAT, WHAT_DESCRIPTION,
' TR_SEQ, EV_SEQ and EnableHistory. AuditableEntity returns Me, while ParentEntity still points to
' the RndvPltAu navigation property. The class attributes name RndvPltHs and RndvPltAuHsDetails as
' its history types.
Imports RnD.Common
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.IfDependent
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvPltHs))>
<HistoryDetails(GetType(RndvPltAuHsDetails))>
Public Class RndvPltAuLang : Inherits BaseEntity : Implements ILanguageEntityHasValue : Implements IHasAuditableEntity : Implements IEntity : Implements IAuditable
    <EntityKey(1)>
    Public Property PT As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property AU As Decimal
    <EntityKey(4)>
    Public Property AUSEQ As Decimal
    <EntityKey(5)>
    Public Property LANG_ID As Decimal Implements ILanguageEntityHasValue.LanguageId
    Public Property VALUE As String Implements ILanguageEntityHasValue.Value

#Region "What Field For Checking Pupose"
    ''' <summary>
    ''' Backing store for WHAT, so the setter can compare against the current value before replacing
    ''' it.
    ''' </summary>
    Private Property mWHAT As String
    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the EquipmentSerialNumber description, later assignments are
            ' ignored, so that marker sticks. For example, setting it to that description and then
            ' to "X" still returns the description. Any other value can be overwritten freely.
            If mWHAT <> RnD.Common.Enums.What.EquipmentSerialNumber.GetDescription() Then mWHAT = value
        End Set
    End Property

    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' New instances start with history enabled.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
#End Region

    Public Overloads ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvPltAu
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' Returns this row itself, not its parent, so callers get this row's own WHAT and sequence
    ''' fields.
    ''' </summary>
    Public Overloads ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvPltAu As RndvPltAu

End Class
