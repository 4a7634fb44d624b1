' Holds one translated text value for an RndvFrAu record in one language, identified by six
' numbered key parts ending with LANG_ID, and carries the audit fields read by the history layer.
' LanguageId is a second view of LANG_ID for code that works through the language interface. The
' entity reports itself as its own auditable entity, and its partial counterpart supplies the
' parent record used for history.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Partial Public Class RndvFrAuLang
    Inherits BaseEntity
    Implements ILanguageEntityHasValue, IHasAuditableEntity, IEntity, IAuditable


    'Public KEY
    <EntityKey(1)> _
    Public Property FR As Decimal

    <EntityKey(2)> _
    Public Property FR_VERSION As Decimal

    <EntityKey(3)> _
    Public Property CONTEXT As Decimal

    <EntityKey(4)> _
    Public Property AU As Decimal

    <EntityKey(5)> _
    Public Property AUSEQ As Decimal    'Public KEY

    <EntityKey(6)> _
    Public Property LANG_ID As Decimal

    ''' <summary>
    ''' Reads and writes LANG_ID directly, so both names always hold the same number.
    ''' </summary>
    Public Property LanguageId As Decimal Implements ILanguageEntityHasValue.LanguageId
        Get
            Return LANG_ID
        End Get
        Set(value As Decimal)
            LANG_ID = value
        End Set
    End Property

    Public Property VALUE As String Implements ILanguageEntityHasValue.Value


    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the description of What.TranslateVariable, any later assignment is
            ' ignored and that marker stays in place.
            If mWHAT <> EnumExtensions.GetDescription(RnD.Common.Enums.What.TranslateVariable) Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Shadows Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Shadows Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    Public Overridable Property RndvFrAu As RndvFrAu

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
