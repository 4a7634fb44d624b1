' Entity row for a CT entry under an RndvEq version, keyed by EQ, VERSION and CT, with audit
' fields and the history types named in its attributes. VALUE_S is localizable: with
' UpdateLanguageInstanceDelegate set, writes go to the delegate and reads come from a private
' cached copy, otherwise both use the VALUE_S_MAIN column. Loading VALUE_S_COMPUTED refreshes that
' cache. MANUALLY_ENTERED is a NullableBool kept as text in MANUALLY_ENTERED_STR and converted on
' every read and write. The remaining nullable numeric fields are plain columns, alongside
' navigation properties to RndvSc and RndvScMe.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<HistoryTable(GetType(RndvEqHs)), _
 HistoryDetails(GetType(RndvEqCtHsDetails))>
Partial Public Class RndvEqCt
    Inherits BaseEntity
    Implements IEventRules, IHasLanguageEntity, IEntity, IAuditable, IHasAuditableEntity

    ''' <summary>
    ''' Seeds the VALUE_S cache from the loaded column, turns history recording on by default and
    ''' starts with an empty language collection.
    ''' </summary>
    Sub New()
        VALUE_S_COMPUTED_TEMP = VALUE_S_COMPUTED
        EnableHistory = True
        RndvEqCtLang = New HashSet(Of RndvEqCtLang)
    End Sub

    ''' <summary>
    ''' Holds what VALUE_S returns while a delegate is set, and is written by the VALUE_S setter and
    ''' by the VALUE_S_COMPUTED setter.
    ''' </summary>
    Private Property VALUE_S_COMPUTED_TEMP As String


    <IgnoreTrack>
    Public Property VALUE_S As String
        Get
            ' In delegate mode the setter never writes VALUE_S_MAIN, so the cache, not the main
            ' column, holds the latest value.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_S_COMPUTED_TEMP
            End If
            Return VALUE_S_MAIN
        End Get
        Set(value As String)
            ' Empty or whitespace-only input becomes Nothing; for example, " " is stored as
            ' Nothing, so blank and missing text are one state.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Passes the VALUE_S metadata, the value and this entity to the delegate, and
                ' Single throws unless exactly one cache entry named VALUE_S exists for RndvEqCt.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvEqCt)).Single(Function(x) x.Name = NameOf(RndvEqCt.VALUE_S)), value, Me)
            Else

                VALUE_S_MAIN = value
            End If
            ' The value is cached in both branches so that the next read returns what was just
            ' set.
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

    <IgnoreSerialization>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' A new list is built on each call, so adding to or removing from it leaves
            ' RndvEqCtLang unchanged.
            Return Me.RndvEqCtLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored rather than added.
        If Not aLangEntity Is Nothing Then
            Me.RndvEqCtLang.Add(aLangEntity)
        End If
    End Sub


#Region "IEntity"
    <EntityKey(1)>
    Public Property EQ As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

#End Region


    ''' <summary>
    ''' Unlike EQ, VERSION and CT, SEQ carries no EntityKey attribute.
    ''' </summary>
    Public Property SEQ As Decimal

    <EntityKey(4)>
    Public Property CT As String

#Region "MANUALLY_ENTERED"
    Private _MANUALLY_ENTERED_STR As String
    <Obsolete("Should not be used. The property is used for db access only")>
    Public Property MANUALLY_ENTERED_STR As String
        Protected Set(ByVal value As String)
            _MANUALLY_ENTERED_STR = value
        End Set
        Get
            Return _MANUALLY_ENTERED_STR
        End Get
    End Property

    <CustomFunc("EF.Enums.EdmFunctions.ConvertNullableBool")>
    Public Property MANUALLY_ENTERED As NullableBool
        Get
            ' Each read converts the stored text through EdmFunctions.ConvertNullableBool, and the
            ' CustomFunc attribute above names that same function.
            Return EdmFunctions.ConvertNullableBool(MANUALLY_ENTERED_STR)
        End Get
        Set(ByVal value As NullableBool)
            ' Stores the description of the enum member, not its numeric value, in the string
            ' column.
            MANUALLY_ENTERED_STR = value.GetDescription()
        End Set
    End Property
#End Region

#Region "VALUE_S"
    Private _VALUE_S_COMPUTED As String
    <Obsolete("Should not be used. The property is used for db access only")>
    Public Property VALUE_S_COMPUTED As String
        Protected Set(ByVal value As String)
            _VALUE_S_COMPUTED = value
            ' Loading this column also refreshes the cache, so VALUE_S in delegate mode returns
            ' the loaded text until it is set again.
            VALUE_S_COMPUTED_TEMP = value
        End Set
        Get
            Return _VALUE_S_COMPUTED
        End Get
    End Property

    Private _VALUE_S_MAIN As String
    <Obsolete("Should not be used. The property is used for db access only")>
    Public Property VALUE_S_MAIN As String
        Protected Set(ByVal value As String)
            _VALUE_S_MAIN = value
        End Set
        Get
            Return _VALUE_S_MAIN
        End Get
    End Property

#End Region

    Public Property VALUE_F As Double?

    Public Property FORMAT As String

    Public Property UNIT As String

    Public Property SC As Decimal?
    Public Property PG As Decimal?
    Public Property PGNODE As Decimal?
    Public Property PA As Decimal?
    Public Property PANODE As Decimal?
    Public Property [ME] As Decimal?
    Public Property MENODE As Decimal?

    Private Property mWHAT As String

    <IgnoreSerialization>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(ByVal value As String)
            ' Once WHAT equals the description of What.M_ALB_NA, every later assignment is
            ' silently ignored.
            If Me.mWHAT = RnD.Common.Enums.What.M_ALB_NA.GetDescription() Then Return
            Me.mWHAT = value
        End Set
    End Property

    <IgnoreSerialization>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    <IgnoreSerialization>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    <IgnoreSerialization>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    <IgnoreTrack, IgnoreSerialization>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    <IgnoreTrack, IgnoreSerialization>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#Region "Referencing Navigation Properties"
    Public Overridable Property RndvEq As RndvEq

    Public Overridable Property RndvEqCtLang As ICollection(Of RndvEqCtLang)
    Public Overridable Property RndvSc As RndvSc
    Public Overridable Property RndvScMe As RndvScMe

#End Region

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
