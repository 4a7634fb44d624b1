' Defines a per-language text value for an RndvUsAu row, keyed by US, AU, AUSEQ and LANG_ID.
' Unlike RndvUpAuLang, it has no VERSION column, so the ForeignKey to RndvUsAu uses only US, AU
' and AUSEQ. History is recorded in RndvUsHs with RndvUsAuHsDetails details.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
<HistoryTable(GetType(RndvUsHs))>
<HistoryDetails(GetType(RndvUsAuHsDetails))>
Public Class RndvUsAuLang
    Inherits BaseEntity
    Implements IAuditable
    Implements ILanguageEntityHasValue
    Implements IHasAuditableEntity
    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
#Region "Parent Entity"
    ''' <summary>
    ''' ParentEntity is reached through ILanguageEntityHasValue, which must derive from
    ''' ILanguageEntity for this Implements clause to compile.
    ''' </summary>
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvUsAu
        End Get
    End Property
#End Region
    <EntityKey(1)>
    Public Property US As Decimal
    <EntityKey(2)>
    Public Property AU As Decimal
    <EntityKey(3)>
    Public Property AUSEQ As Decimal
    <EntityKey(4)>
    Public Property LANG_ID As Decimal
    Public Property VALUE As String Implements ILanguageEntityHasValue.Value
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT equals the What.None description, further sets are ignored, so that value
            ' stays.
            If mWHAT <> Global.RnD.Common.Enums.What.None.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ


    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
    ''' <summary>
    ''' History is on by default, and AuditableEntity below returns this row, not RndvUsAu.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    <ForeignKey("US,AU,AUSEQ")>
    Public Overridable Property RndvUsAu As RndvUsAu
End Class
