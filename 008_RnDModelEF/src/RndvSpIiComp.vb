' Holds one component row linked to an RndvSpIi parent, with numeric keys and quantities, two
' localizable descriptions, several tri-state flags and audit fields. The description setters
' route each write either to a language delegate supplied through IHasLanguageEntity or to the
' MAIN backing columns, and the getters read back from whichever side that choice used. Each
' tri-state flag is persisted as text in a *_STR column and converted on every read and write.
' Audit data is exposed through IAuditable, and history is recorded through the types named in the
' HistoryTable and HistoryDetails attributes.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<HistoryTable(GetType(RndvSpIcHs))>
<HistoryDetails(GetType(RndvSpIiHsDetails))>
Partial Public Class RndvSpIiComp
    Inherits BaseEntity
    Implements IEventRules
    Implements IComplexAuditableEntity
    Implements IHasLanguageEntity
    Implements IHasDescriptions
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IHasSequence

    ''' <summary>
    ''' History is on by default, and the child collections start as empty sets so that
    ''' AttachLanguageEntity and other Add calls work on a new instance without null checks.
    ''' </summary>
    Public Sub New()
        Me.EnableHistory = True
        RndvSpIiCompLang = New HashSet(Of RndvSpIiCompLang)()
        RndvSpIiCompAl = New HashSet(Of RndvSpIiCompAl)()
        RndvSpIiCompAu = New HashSet(Of RndvSpIiCompAu)()
    End Sub

    ''' <summary>
    ''' Stays Nothing until a parent is assigned explicitly. Assigning Nothing later brings back the
    ''' fallback in the getter.
    ''' </summary>
    Private aParent As IAuditable
    Public Property ParentEntity As IAuditable Implements IComplexAuditableEntity.ParentEntity
        Get
            ' With no explicit parent, the RndvSpIi navigation property acts as the parent, so the
            ' result can still be Nothing if that navigation is not loaded.
            If aParent Is Nothing Then
                Return RndvSpIi
            End If
            Return aParent
        End Get
        Set(value As IAuditable)
            aParent = value
        End Set
    End Property

    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC

        Get
            ' Without a language delegate the persisted MAIN column is authoritative. With one,
            ' the getter returns the last value written through this property instead.
            If AddLanguageInstanceDelegate Is Nothing Then
                Return SHORT_DESC_MAIN
            Else
                Return SHORT_DESC_COMPUTED
            End If
        End Get
        Set(value As String)
            ' Blank or whitespace-only input is stored as Nothing, so "  " and "" both read back
            ' as Nothing.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' The delegate is given the cached PropertyInfo for SHORT_DESC. Single throws if
                ' the cache for "RndvSpIiComp" does not hold exactly one property with that name.
                AddLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvSpIiComp").Single(Function(x As Reflection.PropertyInfo) x.Name = "SHORT_DESC"), value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' COMPUTED is updated in both branches so that a read through a delegate returns what
            ' was just set, even though MAIN was not touched.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same routing as SHORT_DESC, using the DESCRIPTION_MAIN and DESCRIPTION_COMPUTED
    ''' columns.
    ''' </summary>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If AddLanguageInstanceDelegate Is Nothing Then
                Return DESCRIPTION_MAIN
            Else
                Return DESCRIPTION_COMPUTED
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' Throws in the same way as the SHORT_DESC setter if the DESCRIPTION lookup does
                ' not match exactly one property.
                AddLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvSpIiComp").Single(Function(x As Reflection.PropertyInfo) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Private, so it can only be assigned through the IHasLanguageEntity interface. Whether it is
    ''' set decides how both description properties read and write.
    ''' </summary>
    <IgnoreSerialization>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' ToList builds a new list on every call, so adding to or removing from the result
            ' does not change RndvSpIiCompLang.
            Return RndvSpIiCompLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored. Any other ILanguageEntity that is not an RndvSpIiCompLang
        ' makes CType throw an InvalidCastException.
        If aLangEntity Is Nothing Then Return
        RndvSpIiCompLang.Add(CType(aLangEntity, RndvSpIiCompLang))
    End Sub


    Public Property SP As Decimal

    Public Property SP_VERSION As Decimal

    Public Property IC As Decimal

    Public Property ICNODE As Decimal

    Public Property IINODE As Decimal

    Public Property CP As Decimal
    Public Property CP_VERSION As Decimal

    Private _SHORT_DESC_COMPUTED As String
    ''' <summary>
    ''' Raw storage behind SHORT_DESC. The setter is protected so outside code must go through the
    ''' routing in SHORT_DESC.
    ''' </summary>
    <Obsolete> Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _SHORT_DESC_MAIN As String
    <Obsolete> Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property

    Private _DESCRIPTION_COMPUTED As String
    <Obsolete> Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String
    <Obsolete> Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    <Filterable> Public Property QUANTITY As Decimal?

    ''' <summary>
    ''' UNIQUE_ID carries the EntityKey attribute with the argument 13.
    ''' </summary>
    <EntityKey(13)> Public Property UNIQUE_ID As Decimal

    Public Property PARENT_IDENTIFIER As Decimal?

    Public Property ORDER_NUMBER As Decimal?

    Private _LOG_HS_STR As String
    ''' <summary>
    ''' Text form of LOG_HS. The setter is protected, so callers should use the typed LOG_HS
    ''' property.
    ''' </summary>
    <Obsolete> Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Reads convert the stored text with EdmFunctions.ConvertNullableBool, and writes store the
    ''' enum value's GetDescription text, so the two directions must agree on that text.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property

    Private _SHOW_PERCENT_STR As String
    <Obsolete> Public Property SHOW_PERCENT_STR As String
        Get
            Return _SHOW_PERCENT_STR
        End Get
        Protected Set(value As String)
            _SHOW_PERCENT_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same text round trip as LOG_HS, backed by SHOW_PERCENT_STR.
    ''' </summary>
    Public Property SHOW_PERCENT As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(SHOW_PERCENT_STR)
        End Get
        Set(value As NullableBool)
            SHOW_PERCENT_STR = value.GetDescription
        End Set
    End Property

    Private _CHILD_QTY_RELATIVE_STR As String
    <Obsolete> Public Property CHILD_QTY_RELATIVE_STR As String
        Get
            Return _CHILD_QTY_RELATIVE_STR
        End Get
        Protected Set(value As String)
            _CHILD_QTY_RELATIVE_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same text round trip, backed by CHILD_QTY_RELATIVE_STR.
    ''' </summary>
    Public Property CHILD_QTY_RELATIVE As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(CHILD_QTY_RELATIVE_STR)
        End Get
        Set(value As NullableBool)
            CHILD_QTY_RELATIVE_STR = value.GetDescription
        End Set
    End Property

    Public Property GR As Decimal?

    Public Property GROUP_NAME As String

    Public Property FN As Decimal?

    Public Property FUNCTION_NAME As String

    Private _SHOW_PERCENT_GROUP_STR As String
    <Obsolete> Public Property SHOW_PERCENT_GROUP_STR As String
        Get
            Return _SHOW_PERCENT_GROUP_STR
        End Get
        Protected Set(value As String)
            _SHOW_PERCENT_GROUP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same text round trip, backed by SHOW_PERCENT_GROUP_STR.
    ''' </summary>
    Public Property SHOW_PERCENT_GROUP As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(SHOW_PERCENT_GROUP_STR)
        End Get
        Set(value As NullableBool)
            SHOW_PERCENT_GROUP_STR = value.GetDescription
        End Set
    End Property

    Private _SHOW_PERCENT_FUNC_STR As String
    <Obsolete> Public Property SHOW_PERCENT_FUNC_STR As String
        Get
            Return _SHOW_PERCENT_FUNC_STR
        End Get
        Protected Set(value As String)
            _SHOW_PERCENT_FUNC_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same text round trip, backed by SHOW_PERCENT_FUNC_STR.
    ''' </summary>
    Public Property SHOW_PERCENT_FUNC As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(SHOW_PERCENT_FUNC_STR)
        End Get
        Set(value As NullableBool)
            SHOW_PERCENT_FUNC_STR = value.GetDescription
        End Set
    End Property

    Private _QTY_RELATIVE_TO_GROUP_STR As String
    <Obsolete> Public Property QTY_RELATIVE_TO_GROUP_STR As String
        Get
            Return _QTY_RELATIVE_TO_GROUP_STR
        End Get
        Protected Set(value As String)
            _QTY_RELATIVE_TO_GROUP_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same text round trip, backed by QTY_RELATIVE_TO_GROUP_STR.
    ''' </summary>
    Public Property QTY_RELATIVE_TO_GROUP As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(QTY_RELATIVE_TO_GROUP_STR)
        End Get
        Set(value As NullableBool)
            QTY_RELATIVE_TO_GROUP_STR = value.GetDescription
        End Set
    End Property

    Private _QTY_RELATIVE_TO_FUNC_STR As String
    <Obsolete> Public Property QTY_RELATIVE_TO_FUNC_STR As String
        Get
            Return _QTY_RELATIVE_TO_FUNC_STR
        End Get
        Protected Set(value As String)
            _QTY_RELATIVE_TO_FUNC_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same text round trip, backed by QTY_RELATIVE_TO_FUNC_STR.
    ''' </summary>
    Public Property QTY_RELATIVE_TO_FUNC As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(QTY_RELATIVE_TO_FUNC_STR)
        End Get
        Set(value As NullableBool)
            QTY_RELATIVE_TO_FUNC_STR = value.GetDescription
        End Set
    End Property

    Public Property REC_FACTOR As Decimal?

    Public Property SY As Decimal?

    Public Property DECLARED As Boolean


    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the description of What.SP_II, every later assignment is ignored, so
            ' that value sticks for the rest of the instance's life.
            If mWHAT = RnD.Common.Enums.What.SP_II.GetDescription Then Exit Property
            mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements IComplexAuditableEntity.EnableHistory
    ''' <summary>
    ''' The entity acts as its own auditable entity, so audit code sees the WHAT, TR_SEQ and EV_SEQ
    ''' values declared here.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' Also serves as the parent returned by ParentEntity when no explicit parent has been
    ''' assigned.
    ''' </summary>
    Overridable Property RndvSpIi As RndvSpIi
    Overridable Property RndvComp As RndvComp
    ''' <summary>
    ''' Language rows added by AttachLanguageEntity. LanguageView exposes a copy of this collection.
    ''' </summary>
    Overridable Property RndvSpIiCompLang As ICollection(Of RndvSpIiCompLang)
    Overridable Property RndvSpIiCompAl As ICollection(Of RndvSpIiCompAl)
    Overridable Property RndvSpIiCompAu As ICollection(Of RndvSpIiCompAu)
    Overridable Property RndvSp As RndvSp
    Overridable Property RndvSyn As RndvSyn
    Overridable Property RndvGr As RndvGr
    Overridable Property RndvFn As RndvFn
    Public Overrides Function ToString() As String
        ' The text form comes from RnDConnection.GetStringFunction rather than from any field of
        ' this class.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
