' Defines per-language text rows for several parent entities, each identified by a composite key
' built from EntityKey attributes that ends in LANG_ID. Every row exposes its owning entity as
' IAuditable through ParentEntity. Rows that implement IHasAuditableEntity either send audit work
' to that parent or, for the two Cy classes that also implement IAuditable and carry history
' attributes, to themselves. In those two classes the WHAT setter stops accepting values once the
' ICDCreation description is stored. ToString everywhere delegates to
' RnDConnection.GetStringFunction.
Imports RnD.Common.History
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes

Partial Public Class RndvCsAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue
    Implements Common.Interfaces.IHasAuditableEntity
    ''' <summary>
    ''' The EntityKey numbers run 1 to 4, so a row is identified by CS, AU, AUSEQ and LANG_ID
    ''' together, with one text per language for each parent attribute sequence.
    ''' </summary>
    <EntityKey(1)>
    Public Property CS As Decimal
    <EntityKey(2)>
    Public Property AU As Decimal
    <EntityKey(3)>
    Public Property AUSEQ As Decimal
    <EntityKey(4)>
    Public Property LANG_ID As Decimal Implements Common.Interfaces.ILanguageEntityHasValue.LanguageId
    Public Property VALUE As String Implements Common.Interfaces.ILanguageEntityHasValue.Value

    Public ReadOnly Property ParentEntity As IAuditable _
        Implements Common.Interfaces.ILanguageEntityHasValue.ParentEntity
        Get
            ' TryCast yields Nothing instead of throwing when the navigation property is unset or
            ' the parent cannot be cast to IAuditable, so callers must handle a Nothing parent.
            Return TryCast(RndvCsAu, IAuditable)
        End Get
    End Property

    ''' <summary>
    ''' Overridable lets Entity Framework substitute a lazy-loading proxy for this navigation
    ''' property.
    ''' </summary>
    Public Overridable Property RndvCsAu As RndvCsAu

    Public Overrides Function ToString() As String
        ' Display text comes from the shared RnDConnection.GetStringFunction, the same call used
        ' by every class in this file.
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' Audit requests go to the parent RndvCsAu rather than to this row, because this row
            ' is not IAuditable itself; the result is Nothing whenever ParentEntity is Nothing.
            Return ParentEntity
        End Get
    End Property

End Class

Partial Public Class RndvCsCnLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue
    Implements Common.Interfaces.IHasAuditableEntity
    <EntityKey(1)>
    Public Property CS As Decimal
    <EntityKey(2)>
    Public Property CN As Decimal
    <EntityKey(3)>
    Public Property CNSEQ As Decimal
    <EntityKey(4)>
    Public Property LANG_ID As Decimal Implements Common.Interfaces.ILanguageEntityHasValue.LanguageId
    ''' <summary>
    ''' CN_SHORT_DESC is an extra text column outside the language-value interface and is not part
    ''' of the key.
    ''' </summary>
    Public Property CN_SHORT_DESC As String
    Public Property VALUE As String Implements Common.Interfaces.ILanguageEntityHasValue.Value

    Public Overridable Property RndvCsCn As RndvCsCn

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    Public ReadOnly Property ParentEntity As IAuditable _
        Implements Common.Interfaces.ILanguageEntityHasValue.ParentEntity
        Get
            ' As with RndvCsAuLang, a missing or non-auditable parent gives Nothing here rather
            ' than an exception.
            Return TryCast(RndvCsCn, IAuditable)
        End Get
    End Property
    ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' Changes to this text are audited through the parent RndvCsCn.
            Return ParentEntity
        End Get
    End Property
End Class
<HistoryTable(GetType(RndvCyHs))>
<HistoryDetails(GetType(RndvCyHsDetails))>
Partial Public Class RndvCyLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntity
    Implements IAuditable
    Implements Common.Interfaces.IHasAuditableEntity
    ''' <summary>
    ''' This row is auditable in its own right, keyed by CY, VERSION and LANG_ID, and its class
    ''' attributes name RndvCyHs and RndvCyHsDetails as its history types.
    ''' </summary>
    <EntityKey(1)>
    Public Property CY As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property LANG_ID As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
    Public Property SHORT_DESC As String
    Public Property DESCRIPTION As String
    ''' <summary>
    ''' The seven rule texts are independent columns with no logic here.
    ''' </summary>
    Public Property VALID_SQC_RULE1 As String
    Public Property VALID_SQC_RULE2 As String
    Public Property VALID_SQC_RULE3 As String
    Public Property VALID_SQC_RULE4 As String
    Public Property VALID_SQC_RULE5 As String
    Public Property VALID_SQC_RULE6 As String
    Public Property VALID_SQC_RULE7 As String

    ''' <summary>
    ''' Private backing store, so that the WHAT setter can inspect the current value before it
    ''' replaces it.
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the ICDCreation description, later assignments are ignored. For
            ' example, setting the ICDCreation description and then another value still reads back
            ' as the ICDCreation description.
            If mWHAT <> Common.Enums.WHAT.ICDCreation.GetDescription Then
                mWHAT = value
            End If

        End Set
    End Property

    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    ''' <summary>
    ''' TR_SEQ and EV_SEQ are plain values required by IAuditable and are not checked here.
    ''' </summary>
    Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ReadOnly Property ParentEntity As IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            ' The parent RndvCy is returned directly, without the TryCast used by the Cs rows.
            Return RndvCy
        End Get
    End Property
    Public Overridable Property RndvCy As RndvCy

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' Returning Me makes this language row its own audit target, unlike the Cs rows that
            ' defer to their parents.
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' History is on by default; a caller sets False to skip it for this instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
End Class
<HistoryTable(GetType(RndvCyHs))>
<HistoryDetails(GetType(RndvCyAuHsDetails))>
Partial Public Class RndvCyAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue
    Implements Common.Interfaces.IHasAuditableEntity
    Implements IAuditable
    ''' <summary>
    ''' The five-part key adds AU and AUSEQ to the CY and VERSION pair. This class uses the same
    ''' RndvCyHs history table as RndvCyLang but its own details type, RndvCyAuHsDetails.
    ''' </summary>
    <EntityKey(1)>
    Public Property CY As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal


    <EntityKey(3)>
    Public Property AU As Decimal
    <EntityKey(4)>
    Public Property AUSEQ As Decimal
    <EntityKey(5)>
    Public Property LANG_ID As Decimal Implements Common.Interfaces.ILanguageEntityHasValue.LanguageId
    Public Property VALUE As String Implements Common.Interfaces.ILanguageEntityHasValue.Value

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get

            Return mWHAT
        End Get
        Set(value As String)
            ' This is the same guard as in RndvCyLang, so an ICDCreation marker survives later
            ' WHAT assignments.
            If mWHAT <> Common.Enums.WHAT.ICDCreation.GetDescription Then
                mWHAT = value
            End If

        End Set
    End Property

    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ReadOnly Property ParentEntity As IAuditable Implements Common.Interfaces.ILanguageEntityHasValue.ParentEntity
        Get
            Return RndvCyAu
        End Get
    End Property

    Public Overridable Property RndvCyAu As RndvCyAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' This row audits itself rather than its RndvCyAu parent.
            Return Me
        End Get
    End Property

    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
End Class
Partial Public Class RndvDcLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntity
    ''' <summary>
    ''' This class implements neither IAuditable nor IHasAuditableEntity, so it only reports its
    ''' parent through ParentEntity.
    ''' </summary>
    <EntityKey(1)>
    Public Property DC As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property LANG_ID As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
    Public Property DESCRIPTION As String
    ReadOnly Property ParentEntity As IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            Return RndvDc
        End Get
    End Property
    Public Overridable Property RndvDc As RndvDc

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

Partial Public Class RndvDcAuLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntityHasValue
    Implements Common.Interfaces.IHasAuditableEntity
    <EntityKey(1)>
    Public Property DC As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property AU As Decimal
    <EntityKey(4)>
    Public Property AUSEQ As Decimal
    ''' <summary>
    ''' The key is DC, VERSION, AU, AUSEQ and LANG_ID, matching the versioned shape of RndvCyAuLang
    ''' but without its own audit state.
    ''' </summary>
    <EntityKey(5)>
    Public Property LANG_ID As Decimal Implements Common.Interfaces.ILanguageEntityHasValue.LanguageId
    Public Property VALUE As String Implements Common.Interfaces.ILanguageEntityHasValue.Value

    Public ReadOnly Property ParentEntity As IAuditable _
        Implements Common.Interfaces.ILanguageEntityHasValue.ParentEntity
        Get
            Return RndvDcAu
        End Get
    End Property

    Public Overridable Property RndvDcAu As RndvDcAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' Auditing is delegated to the parent RndvDcAu.
            Return ParentEntity
        End Get
    End Property
End Class
Partial Public Class RndvDcTpLang
    Inherits BaseEntity
    Implements Common.Interfaces.ILanguageEntity
    ''' <summary>
    ''' The key has no VERSION part, so there is exactly one description per DC_TP and language.
    ''' </summary>
    <EntityKey(1)>
    Public Property DC_TP As Decimal
    <EntityKey(2)>
    Public Property LANG_ID As Decimal Implements Common.Interfaces.ILanguageEntity.LanguageId
    Public Property DESCRIPTION As String

    ReadOnly Property ParentEntity As IAuditable Implements Common.Interfaces.ILanguageEntity.ParentEntity
        Get
            ' TryCast returns Nothing when RndvDcTp is unset or does not implement IAuditable.
            Return TryCast(RndvDcTp, IAuditable)
        End Get
    End Property
    Public Overridable Property RndvDcTp As RndvDcTp

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
