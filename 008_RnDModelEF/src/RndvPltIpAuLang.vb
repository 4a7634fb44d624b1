' Per-language text value row keyed by PT, VERSION, IP, SEQ, AU, AUSEQ and the language id, seven
' key parts in all. It implements IAuditable directly, keeping its own WHAT, WHAT_DESCRIPTION,
' TR_SEQ, EV_SEQ and EnableHistory. AuditableEntity returns Me, while ParentEntity returns the
' RndvPltIpAu navigation property. RndvPltHs and RndvPltIpAuHsDetails are declared as its history
' types.
Imports RnD.Common
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.IfDependent
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvPltHs))>
<HistoryDetails(GetType(RndvPltIpAuHsDetails))>
Public Class RndvPltIpAuLang : Inherits BaseEntity : Implements ILanguageEntityHasValue : Implements IHasAuditableEntity : Implements IEntity : Implements IAuditable
    <EntityKey(1)>
    Public Property PT As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property IP As Decimal
    <EntityKey(4)>
    Public Property SEQ As Decimal
    <EntityKey(5)>
    Public Property AU As Decimal
    <EntityKey(6)>
    Public Property AUSEQ As Decimal
    <EntityKey(7)>
    Public Property LANG_ID As Decimal Implements ILanguageEntityHasValue.LanguageId
    Public Property VALUE As String Implements ILanguageEntityHasValue.Value

#Region "What Field For Checking Pupose"
    ''' <summary>
    ''' Private backing field that lets the WHAT setter inspect the value already held.
    ''' </summary>
    Private Property mWHAT As String
    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' After WHAT is set to the EquipmentSerialNumber description, every later assignment
            ' is dropped. For example, assigning that description and then "Y" leaves WHAT at the
            ' description, while a first value "Y" can still be replaced.
            If mWHAT <> RnD.Common.Enums.What.EquipmentSerialNumber.GetDescription() Then mWHAT = value
        End Set
    End Property

    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' Defaults to True, so history stays on unless a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
#End Region

    Public Overloads ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return Me.RndvPltIpAu
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' Returns Me, so audit data is taken from this language row's own fields rather than from
    ''' RndvPltIpAu.
    ''' </summary>
    Public Overloads ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property RndvPltIpAu As RndvPltIpAu

End Class
