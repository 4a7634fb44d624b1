' Holds the short and long description of one RndvEnIiComp row in one language, keyed first by
' UNIQUE_ID and then by LANG_ID. The row audits itself. The history attributes name the history
' and detail types, and WHAT, WHAT_DESCRIPTION, TR_SEQ and EV_SEQ carry its audit fields.
' AuditableEntity returns the row itself, while ParentEntity hands back the owning RndvEnIiComp
' through its navigation property.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvEnIiCompHs))>
<HistoryDetails(GetType(RndvEnIiCompHsDetails))>
Public Class RndvEnIiCompLang
    Inherits BaseEntity
    Implements ILanguageEntity, IEntity, IAuditable, IHasAuditableEntity
    <EntityKey(1)>
    Public Property UNIQUE_ID As Decimal

    <EntityKey(2)>
    Public Property LANG_ID As Decimal Implements ILanguageEntity.LanguageId

    Public Property SHORT_DESC As String
    Public Property DESCRIPTION As String
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the description of What.SYSTEM, any later assignment is silently
            ' ignored, so a row marked as system cannot be relabelled.
            If mWHAT <> EnumExtensions.GetDescription(Global.RnD.Common.Enums.What.SYSTEM) Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' History is recorded by default; set this to False to skip it for this row.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    Public ReadOnly Property ParentEntity As IAuditable Implements ILanguageEntity.ParentEntity
        Get
            Return RndvEnIiComp
        End Get
    End Property
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
    Public Overridable Property RndvEnIiComp As RndvEnIiComp

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
