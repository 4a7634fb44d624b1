Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
'''<summary>
''' View 
''' </summary>
<HistoryTable(GetType(RnD.Model.EF.RndvPrHs))>
<HistoryDetails(GetType(RnD.Model.EF.RndvPrAuHsDetails))>
Public Class RndvPrAu
    Inherits BaseEntity
    Implements IHasLanguageEntity
    Implements IEntityWithFormat
    Implements IHasInternalAttributeEntity(Of RndvAu)
    Implements IFilterableEntity
    Implements IHasLocalizableValue
    Implements IHasParentLanguageEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity

    ''' <summary>
    ''' built-in filter property
    ''' </summary>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    <NotMapped>
    ReadOnly Property ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            ' Returns Nothing when the RndvAu navigation has not been loaded or set.
            Return Me.RndvAu
        End Get
    End Property
    Overloads Property InternalRndvAu As RndvAu Implements IHasInternalAttributeEntity(Of RndvAu).InternalRndvAu

    Public ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            ' Uses InternalRndvAu, which is a separate property from the RndvAu navigation
            ' property used by ConfigurationalEntity and Format.
            Return Me.InternalRndvAu
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The cache is keyed by the runtime type name. The language row's VALUE maps to
            ' DEFAULT_VALUE on the attribute's language row. A new dictionary is built on
            ' every call, even when the cache already holds one.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {
                       {GetType(RndvPrAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}})
        End Get
    End Property
    ''' <summary>
    '''  Is dynamically replacing Property value to select triggred changes without Property.Get
    ''' </summary>
    ''' <remarks></remarks>
    <NotMapped()>
    Private Property VALUE_COMPUTED_TEMP As String = VALUE_COMPUTED


    ''' <summary>
    ''' When UpdateLanguageInstanceDelegate is set, writes go to a language copy and VALUE_MAIN
    ''' is left unchanged. The getter then returns VALUE_COMPUTED_TEMP, which holds the last
    ''' value written or computed.
    ''' </summary>
    <NotMapped()>
    Public Overloads Property VALUE As String Implements IAttributeEntityWithoutRootId.VALUE, IHasLocalizableValue.VALUE
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            End If
            Return VALUE_MAIN
        End Get
        Set(value As String)

            ' Empty and whitespace-only input is stored as Nothing, so "" and "  " both read
            ' back as Nothing.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws if the cached localizable properties for "RndvPrAu" contain no
                ' entry named VALUE, or more than one.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvPrAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' This runs on both paths, so the getter returns the value just set whether or not
            ' it was routed to a language copy.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

#Region " Interface Implementations"
    ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' Gives an empty string rather than failing when no attribute is linked.
            If RndvAu IsNot Nothing Then Return RndvAu.FORMAT
            Return String.Empty
        End Get
    End Property

    <IgnoreSerialization()>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a new list; adding to it does not change RndvPrAuLang.
            Return Me.RndvPrAuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            ' Nothing is ignored. Any entity that is not an RndvPrAuLang throws
            ' InvalidCastException.
            Me.RndvPrAuLang.Add(DirectCast(aLangEntity, RndvPrAuLang))
        End If
    End Sub
#End Region

    Public Property PR As Decimal
    ''' <summary>
    ''' Key part 1 shares the _PR backing field with the RndvPr foreign key, so setting it also
    ''' changes which product this row links to.
    ''' </summary>
    <EntityKey(1)>
    Public Overloads Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return Me._PR
        End Get
        Set(value As Decimal)
            Me._PR = value
        End Set
    End Property

    Private _VERSION As Decimal
    ''' <summary>
    ''' Key part 2 is also part of the RndvPr foreign key.
    ''' </summary>
    <EntityKey(2)>
    Public Overloads Property VERSION As Decimal
        Get
            Return Me._VERSION
        End Get
        Set(value As Decimal)
            Me._VERSION = value
        End Set
    End Property


#Region "Persistent Properties"

    'PR -> aus Basisklasse

#End Region 'Persistent Properties

    '''<summary>
    ''' AU -> foreignly aus Basisklasse
    ''' </summary>
    Public Overloads Property AU As Decimal Implements IAttributeEntityBase.AU

    '''<summary>
    ''' AU_VERSION -> foreignly aus Basisklasse
    ''' </summary>
    Public Overloads Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION

    '''<summary>
    ''' also foreignly aus Basisklasse
    ''' </summary>
    Public Overloads Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

    Private _VALUE_COMPUTED As String

    '''<summary>
    ''' From former Logic getting the possibility to define different values if more direct links than one to a given AU exist
    ''' </summary>
    <Obsolete()>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_COMPUTED = value
            ' Keeps the temp value in step, so VALUE shows a loaded computed value while
            ' language routing is active.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private _VALUE_MAIN As String

    '''<summary>
    ''' also a Date-Value is saved as string;  but then the string is formateed like ISO format  ->  WARNING: cursors cannot handle date-values
    ''' </summary>
    <Obsolete()>
    Public Property VALUE_MAIN As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_MAIN = value
        End Set
    End Property

    '''<summary>
    ''' From former Logic getting the possibility to define different values if more direct links than one to a given AU exist
    ''' </summary>
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once mWHAT holds the ONLY_VERSION_COMPARISION description, WHAT can no longer
            ' change. Later assignments are silently dropped.
            If mWHAT <> RnD.Common.Enums.What.ONLY_VERSION_COMPARISION.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    '''<summary>
    ''' ragypawTx periodTy period begin text
    ''' </summary>
    <NotMapped>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    '''<summary>
    ''' ragypawTx periodTy trSeq ???
    ''' </summary>
    <NotMapped>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    '''<summary>
    ''' contains EV object identifier if and only if the current record contains an effective value
    ''' </summary>
    <NotMapped>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    <NotMapped>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


#Region "Navigation Properties"

    '''<summary>
    ''' Parent Child Navigation Property: PARENTS
    ''' </summary>
    <ForeignKey("_PR, VERSION")>
    Public Overridable Property RndvPr As RndvPr

    '''<summary>
    ''' Parent Child Navigation Property: PARENTS
    ''' </summary>
    <ForeignKey("_AU, AU_VERSION")>
    Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu

    '''<summary>
    ''' State-View Self Collection (per Entity-Type; can not be separated via Languages); 
    ''' </summary>
    Public Overridable Property RndvPrAuLang As ICollection(Of RndvPrAuLang) = New HashSet(Of RndvPrAuLang)


#End Region 'Navigation Properties

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function


End Class
