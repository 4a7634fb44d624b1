' Holds one attribute row linked to an RndvIp and an RndvAu, with a five-part key, audit fields
' and per-language child rows. VALUE switches on AddLanguageInstanceDelegate. When the delegate is
' set, writes are handed to it together with the property's metadata and are only cached locally
' in VALUE_COMPUTED_TEMP; otherwise writes land in VALUE_MAIN. LocalizablePropertyNameMapping
' pairs this type's language VALUE with DEFAULT_VALUE on RndvAuLang, and ParentView exposes
' RndvAuInternal as the parent language holder.
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Common.Enums.EnumExtensions
Imports RnD.Common.History
Imports RnD.Common.ValueComputing

<Model.EF.Attributes.HistoryTable(GetType(RndvIpHs)), Model.EF.Attributes.HistoryDetails(GetType(RndvIpAuHsDetails))>
Partial Public Class RndvIpAu
    Inherits BaseEntity
    Implements IHasInternalAttributeEntity(Of RndvAu)
    Implements IFilterableEntity, Common.Interfaces.IHasLocalizableValue, IHasParentLanguageEntity, IAuditable, Common.Interfaces.IHasAuditableEntity

    ''' <summary>
    ''' History starts enabled and the language set starts empty, so AttachLanguageEntity works on a
    ''' new instance; VALUE_COMPUTED_TEMP is seeded from VALUE_COMPUTED and is the value VALUE
    ''' returns in delegate mode.
    ''' </summary>
    Sub New()
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        RndvIpAuLang = New HashSet(Of RndvIpAuLang)
    End Sub

    Public ReadOnly Property ConfigurationalEntity As IParentOfFilterableEntity Implements Common.Interfaces.IFilterableEntity.ConfigurationalEntity
        Get
            Return RndvAu
        End Get
    End Property


    ''' <summary>
    ''' This is separate from the RndvAu navigation property: ParentView reads this one, while
    ''' ConfigurationalEntity and Format read RndvAu, so the two can refer to different objects.
    ''' </summary>
    Private Property RndvAuInternal As RndvAu Implements IHasInternalAttributeEntity(Of RndvAu).InternalRndvAu

    Private ReadOnly Property ParentView As IHasLanguageEntity Implements Common.Interfaces.IHasParentLanguageEntity.ParentView
        Get
            Return RndvAuInternal
        End Get
    End Property
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) _
        Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The cache is keyed by the runtime type's Name, so a derived type gets its own entry
            ' holding the same one-pair mapping; if a named property were absent, GetProperty
            ' would return Nothing and using it as a key would throw ArgumentNullException.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, (
                    New Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) From
                    {
                        {GetType(RndvIpAuLang).GetProperty("VALUE"), GetType(RndvAuLang).GetProperty("DEFAULT_VALUE")}
                    }
                ))
        End Get
    End Property

    Private Property VALUE_COMPUTED_TEMP As String

    Public Property VALUE As String Implements Common.Interfaces.IAttributeEntity.VALUE, Common.Interfaces.IHasLocalizableValue.VALUE
        Get
            ' In delegate mode the stored VALUE_MAIN is bypassed, and the last value passed
            ' through VALUE or VALUE_COMPUTED is returned instead.
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return VALUE_COMPUTED_TEMP
            Else
                Return VALUE_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank or whitespace input becomes Nothing before either branch, so neither the
            ' delegate nor VALUE_MAIN ever receives "  ".
            If String.IsNullOrWhiteSpace(value) Then value = Nothing


            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' The delegate receives the entry named VALUE from the RndvIpAu metadata list, the
                ' value and this entity; Single throws InvalidOperationException if that list has
                ' no entry named VALUE or more than one.
                AddLanguageInstanceDelegate.Invoke(
                    LanguageMetadataCache.LocalizableProperties("RndvIpAu").Single(Function(x) x.Name = "VALUE"), value, Me)
            Else
                VALUE_MAIN = value
            End If
            ' This is updated in both branches so that a following read matches the write; for
            ' example, with a delegate set, VALUE = "  " passes Nothing to the delegate, leaves
            ' VALUE_MAIN unchanged, and VALUE then reads Nothing.
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements Common.Interfaces.IEntityWithFormat.Format
        Get
            Return If(RndvAu IsNot Nothing, RndvAu.FORMAT, String.Empty)
        End Get
    End Property

    <Model.EF.Attributes.IgnoreSerialization> Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' A new list is built on each call, so changes to the result do not reach
            ' RndvIpAuLang; use AttachLanguageEntity to add rows.
            Return RndvIpAuLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored; any ILanguageEntity that is not an RndvIpAuLang makes
        ' DirectCast throw InvalidCastException.
        If aLangEntity IsNot Nothing Then RndvIpAuLang.Add(DirectCast(aLangEntity, RndvIpAuLang))
    End Sub

    Public Property IP As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID reads and writes _IP, the backing field of the auto-property IP, so the two
    ''' properties always hold the same number.
    ''' </summary>
    <Model.EF.Attributes.EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
        Get
            Return _IP
        End Get
        Set(value As Decimal)
            _IP = value
        End Set
    End Property

    Private _VERSION As Decimal
    <Model.EF.Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
        Get
            Return _VERSION
        End Get
        Set(value As Decimal)
            _VERSION = value
        End Set
    End Property

    ''' <summary>
    ''' By their EntityKey numbers the key ranks ROOT_PARENT_ID, VERSION, AUSEQ, AU_VERSION and then
    ''' AU, which is not the declaration order.
    ''' </summary>
    <Model.EF.Attributes.EntityKey(5)>
    Public Property AU As Decimal Implements IAttributeEntityBase.AU


    <Model.EF.Attributes.EntityKey(4)>
    Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION

    <Model.EF.Attributes.EntityKey(3)>
    Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

    Private _VALUE_COMPUTED As String
    ''' <summary>
    ''' Use VALUE property instead!
    ''' </summary>
    <Obsolete>
    Public Property VALUE_COMPUTED As String
        Get
            Return _VALUE_COMPUTED
        End Get
        Protected Set(value As String)
            ' This keeps VALUE_COMPUTED_TEMP in step, so VALUE in delegate mode returns the latest
            ' computed value.
            _VALUE_COMPUTED = value
            VALUE_COMPUTED_TEMP = value
        End Set
    End Property
    Private _VALUE_MAIN As String
    ''' <summary>
    ''' Use VALUE property instead!
    ''' </summary>
    <Obsolete>
    Public Property VALUE_MAIN As String
        Get
            Return _VALUE_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_MAIN = value
        End Set
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT equals the THIS_ENTITY description it stays fixed and further assignments
            ' are ignored.
            If mWHAT <> Global.RnD.Common.Enums.What.THIS_ENTITY.GetDescription() Then
                mWHAT = value
            End If

        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    <Common.Attributes.Ignore()>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity is its own audit record.
            Return Me
        End Get
    End Property


	Public Overridable Property RndvIp As RndvIp
	Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
	Public Overridable Property RndvIpAuLang As ICollection(Of RndvIpAuLang)
 
    Public Overrides Function ToString() As String
        ' The text form is produced by RnDConnection.GetStringFunction for this instance.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
