' Entity for a material record that carries its code and unit fields, a localizable DESCRIPTION,
' audit fields and collections of related rows. DESCRIPTION is routed by
' UpdateLanguageInstanceDelegate: when it is set, writes go through the delegate and reads come
' from DESCRIPTION_COMPUTED; otherwise both use DESCRIPTION_MAIN. ACTIVE and LOG_HS are stored as
' string columns and converted to NullableBool on each access. WHAT cannot be changed once it
' holds the Deleted description. The class attributes link it to history types, and the
' constructor turns history on.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports System.Data.Entity.Core.Metadata.Edm

<HistoryTable(GetType(RndvMaterialHs))>
<HistoryDetails(GetType(RndvMaterialHsDetails))>
Partial Public Class RndvMaterial
    Inherits BaseEntity
    Implements IHasLanguageEntity, IHasDescriptions, RnD.Common.IEntity, IAuditable, IHasAuditableEntity, IDeactivatableEntity, IHasSequence

#Region "Constructors"

    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
    ''' <summary>
    ''' Each navigation collection starts as an empty HashSet, so AttachLanguageEntity and other Add
    ''' calls never find Nothing on a new entity.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        EnableHistory = True
        RndvMaterialLo = New HashSet(Of RndvMaterialLo)
        RndvSpContext = New HashSet(Of RndvSpContext)
        RndvMaterialAu = New HashSet(Of RndvMaterialAu)
        RndvMaterialLang = New HashSet(Of RndvMaterialLang)
        RndvSp = New HashSet(Of RndvSp)

    End Sub

#End Region


#Region "Language Model"
    ''' <summary>
    ''' Main language Language based property. Concrete context language version is determined based on the locale settings and language model. This is the main property to read from.         
    ''' </summary>        
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            ' With a delegate, reads return DESCRIPTION_COMPUTED, which the setter fills with the
            ' last written value.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get

        Set(value As String)
            ' Blank or whitespace-only text is turned into Nothing, so "  " is stored as Nothing.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the metadata cache holds exactly one DESCRIPTION entry for
                ' RndvMaterial. The delegate gets that property's metadata, the value and this
                ' entity.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvMaterial)).Single(Function(x) x.Name = NameOf(DESCRIPTION)), value, Me)
            Else
                DESCRIPTION_MAIN = value

            End If
            ' This runs in both branches, so a later read through the delegate path returns the
            ' value just written.
            DESCRIPTION_COMPUTED = value

        End Set

    End Property
    Private _AddLanguageInstanceDelegate As AddLanguageInstance
    <IgnoreSerialization>
    Public Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(ByVal value As AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a new list each time, so adding to or removing from the result does not
            ' change RndvMaterialLang.
            Return RndvMaterialLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property
    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            ' The collection holds RndvMaterialLang, so an ILanguageEntity of any other runtime
            ' type fails the conversion in Add. A Nothing argument is ignored.
            RndvMaterialLang.Add(aLangEntity)
        End If
    End Sub

#End Region


#Region "Properties"


    Public Property MA As Decimal
    ''' <summary>
    ''' UNIQUE_ID reads and writes _MA, the backing field of MA, so both names share one value;
    ''' setting UNIQUE_ID to 5 makes MA read 5.
    ''' </summary>
    <EntityKey(1)>
    Public Property UNIQUE_ID As Decimal
        Get
            Return _MA
        End Get
        Set(value As Decimal)
            _MA = value
        End Set
    End Property

    <Filterable>
    Public Property MA_VALUE As String

    Private _DESCRIPTION_COMPUTED As String
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    <Filterable>
    Public Property BASE_UOM As String

    <Filterable>
    Public Property MA_SOURCE As String

    <Filterable>
    Public Property BASE_CONV_FACTOR As Decimal?

    <Filterable>
    Public Property BASE_TO_UNIT As String

    <Filterable>
    Public Property DATE_IMPORTED As DateTimeOffset?


    Private _ACTIVE_STR As String
    <Obsolete>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            ' Each read parses ACTIVE_STR, and the setter stores the enum's description text, so
            ' only the string column holds state.
            Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property


    Private _LOG_HS_STR As String
    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    Public Property LOG_HS As NullableBool
        Get
            ' Follows the same string-backed pattern as ACTIVE, with LOG_HS_STR as the stored
            ' column.
            Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property
    Public Property BASE_QUANTITY As Decimal?

    ''' <summary>
    ''' Backing store of WHAT; writes made through IAuditable go through the Deleted check in the
    ''' public WHAT setter.
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' After WHAT holds the Deleted description, later assignments are silently dropped, so
            ' a delete mark cannot be overwritten.
            If mWHAT <> EnumExtensions.GetDescription(RnD.Common.Enums.What.Deleted) Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns the entity itself, because it implements IAuditable directly.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me

        End Get
    End Property

#End Region

#Region "Navigation properties"


    ''' <summary>
    ''' The navigation properties are Overridable, which lets Entity Framework create proxies that
    ''' can lazy-load them.
    ''' </summary>
    Public Overridable Property RndvMaterialLo As ICollection(Of RndvMaterialLo)

    Public Overridable Property RndvSpContext As ICollection(Of RndvSpContext)

    Public Overridable Property RndvMaterialAu As ICollection(Of RndvMaterialAu)

    Public Overridable Property RndvMaterialLang As ICollection(Of RndvMaterialLang)

    Public Overridable Property RndvSp As ICollection(Of RndvSp)

#End Region


    Public Overrides Function ToString() As String
        ' Text formatting is handled by RnDConnection.GetStringFunction, which receives the whole
        ' entity.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
