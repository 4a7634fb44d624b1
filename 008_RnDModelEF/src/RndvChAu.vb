' Defines an entity that links a CH row to an AU attribute and holds one text VALUE per link, with
' per-language copies kept in RndvChAuLang. Reading and writing VALUE depends on whether
' UpdateLanguageInstanceDelegate is set. With the delegate, writes go through it and reads return
' a private copy of the last value. Without it, VALUE reads and writes the VALUE_MAIN column
' directly. The filter parent and the Format string both come from the RndvAu navigation property.
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData

Public Class RndvChAu
    Inherits BaseEntity
    Implements IEventRules, IFilterableEntity, IHasLocalizableValue, IAttributeEntity, IEntity

    Public Sub New()

        ' VALUE_COMPUTED is still Nothing in a fresh instance, so this starts the private copy
        ' empty. Later column assignments keep it in step through VALUE_COMPUTED's setter.
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        Me.RndvChAuLang = New HashSet(Of RndvChAuLang)()
    End Sub

#Region "IFilterableEntity"

    Private ReadOnly Property IFilterableEntity_ConfigurationalEntity() As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return Me.RndvAu
        End Get
    End Property

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Holds what VALUE returns while a language delegate is attached. It is updated by the VALUE
    ''' setter and by the VALUE_COMPUTED setter.
    ''' </summary>
    Private Property VALUE_COMPUTED_TEMP() As String

    Public Property VALUE() As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
        Get
            ' With a delegate attached, VALUE_MAIN is not written by the setter, so the getter
            ' must return the copied value instead.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            End If

            Return VALUE_MAIN
        End Get
        Set
            ' Empty or whitespace-only input such as "  " is stored as Nothing, so blanks never
            ' reach the delegate or the column.
            If String.IsNullOrWhiteSpace(Value) Then
                Value = Nothing
            End If

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the localizable-property metadata for this entity holds
                ' exactly one entry named VALUE.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RnD.Model.EF.RndvChAu)).Single(Function(x) x.Name = NameOf(VALUE)), Value, Me)
            Else
                VALUE_MAIN = Value
            End If

            ' Runs on both branches, so a read right after a write returns the new value even when
            ' the delegate path was taken.
            VALUE_COMPUTED_TEMP = Value
        End Set
    End Property

#End Region

#Region "IEntityWithFormat"

    ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' Returns String.Empty rather than Nothing when the attribute navigation is not
            ' loaded.
            If RndvAu IsNot Nothing Then
                Return RndvAu.FORMAT
            Else
                Return String.Empty
            End If
        End Get
    End Property

#End Region

#Region "IHasLanguageEntity"
    <Attributes.IgnoreSerialization> _
    Public Property UpdateLanguageInstanceDelegate() As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView() As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a new list on each call, so adding to or removing from the result does not
            ' change RndvChAuLang.
            Return Me.RndvChAuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            ' Nothing is ignored; a language entity of any other type makes DirectCast throw
            ' InvalidCastException.
            Me.RndvChAuLang.Add(DirectCast(aLangEntity, RndvChAuLang))
        End If
    End Sub

#End Region

#Region "BaseEntity (TextEntity)"
    ' The CH key column; ROOT_PARENT_ID is the same value under the attribute interface name.
    Public Property CH As Decimal
        Get
            Return ROOT_PARENT_ID
        End Get
        Set(value As Decimal)
            ROOT_PARENT_ID = value
        End Set
    End Property
    <Attributes.EntityKey(1)> _
    Public Property ROOT_PARENT_ID() As Decimal Implements IAttributeEntity.ROOT_PARENT_ID

#End Region

#Region "AttributeEntity"
    Public Property AU() As Decimal Implements IAttributeEntity.AU
    Public Property AU_VERSION() As Decimal Implements IAttributeEntityBase.AU_VERSION
    Public Property AUSEQ() As Decimal Implements IAttributeEntity.AUSEQ
#End Region

#Region "Columns"

    Private _VALUE_COMPUTED As String
    Private _VALUE_MAIN As String

    <Obsolete> _
    Public Property VALUE_COMPUTED() As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            ' Loading or assigning the computed column also refreshes the copy that VALUE returns
            ' in delegate mode.
            _VALUE_COMPUTED = value
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    <Obsolete> _
    Public Property VALUE_MAIN() As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_MAIN = value
        End Set
    End Property

#End Region

#Region "Navigation Properties"
    Public Overridable Property RndvCh() As RndvCh

    Public Overridable Property RndvAu() As RndvAu
    Public Overridable Property RndvChAuLang() As ICollection(Of RndvChAuLang)

#End Region

#Region "Public Methods"
    Public Overrides Function ToString() As String
        ' Text conversion is delegated to RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function
#End Region

End Class
