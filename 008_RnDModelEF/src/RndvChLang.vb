' Defines two language-row entities. RndvChLang has one row per CH and LANG_ID, with descriptive
' text and seven rule strings. RndvChAuLang has one row per CH, AU, AUSEQ and LANG_ID and holds a
' single VALUE. Both map LanguageId onto LANG_ID and point ParentEntity at their navigation
' property. They differ in auditing: RndvChLang is its own IAuditable and returns itself as
' AuditableEntity, while RndvChAuLang has no audit fields and hands back its parent RndvChAu, so
' audit for it is resolved against that parent.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvChHs))>
<HistoryDetails(GetType(RndvChHsDetails))>
Public Class RndvChLang
    Inherits BaseEntity
    Implements ILanguageEntity
    Implements IHasAuditableEntity
    Implements IAuditable

#Region "Auto Generated Properties"
    <HideFromSexyCode("Use The Language enum as the index.")>
    Public Property LanguageId As Decimal Implements ILanguageEntity.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
    <HideFromSexyCode()>
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            ' Returns the RndvCh navigation unchanged, so the result is Nothing whenever that
            ' relation is not set.
            Return Me.RndvCh
        End Get
    End Property


    <EntityKey(1)>
    Public Property CH As Decimal
    <EntityKey(2)>
    Public Property LANG_ID As Decimal
    ''' <summary>
    ''' RndvChLang implements ILanguageEntity without a Value member, so none of these strings is
    ''' exposed through a language-value interface.
    ''' </summary>
    Public Property OBJ_SHORT_DESC As String
    Public Property DESCRIPTION As String
    Public Property VALID_SQC_RULE1 As String
    Public Property VALID_SQC_RULE2 As String
    Public Property VALID_SQC_RULE3 As String
    Public Property VALID_SQC_RULE4 As String
    Public Property VALID_SQC_RULE5 As String
    Public Property VALID_SQC_RULE6 As String
    Public Property VALID_SQC_RULE7 As String

    Private Property mWHAT() As String
    ''' <summary>
    ''' After the Deleted description has been stored, further sets are ignored, so the deleted mark
    ''' cannot be overwritten. Any earlier value can still be replaced.
    ''' </summary>
    Public Shadows Property WHAT() As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            If mWHAT <> RnD.Common.Enums.What.Deleted.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    <HideFromSexyCode()>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

    <HideFromSexyCode()>
    Public Overridable Property RndvCh As RndvCh
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class

Public Class RndvChAuLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue
    Implements IHasAuditableEntity

#Region "Auto Generated Properties"
    <HideFromSexyCode("Use The Language enum as the index.")>
    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property
    <HideFromSexyCode()>
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            ' TryCast yields Nothing, rather than throwing, when RndvChAu is unset or does not
            ' implement IAuditable.
            Return TryCast(Me.RndvChAu, IAuditable)
        End Get
    End Property
    ''' <summary>
    ''' This property is private, so callers reach the text only through
    ''' ILanguageEntityHasValue.Value or through the public VALUE property. Both read and write the
    ''' same field.
    ''' </summary>
    Private Property LanguageValue As String Implements ILanguageEntityHasValue.Value
        Get
            Return VALUE
        End Get
        Set(newValue As String)
            VALUE = newValue
        End Set
    End Property
    ''' <summary>
    ''' Audit is delegated to the parent: this returns ParentEntity, so it is Nothing whenever
    ''' ParentEntity is, and callers have to allow for that.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return ParentEntity
        End Get
    End Property
    <EntityKey(1)>
    Public Property CH As Decimal
    <EntityKey(2)>
    Public Property AU As Decimal
    <EntityKey(3)>
    Public Property AUSEQ As Decimal
    <EntityKey(4)>
    Public Property LANG_ID As Decimal
    Public Property VALUE As String

#End Region

    <HideFromSexyCode()>
    Public Overridable Property RndvChAu As RndvChAu
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
