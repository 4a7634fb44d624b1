' Holds one attribute row linked to an RndvComp and an RndvAu, with its value, a five-part key,
' audit fields and per-language child rows. Writes go through VALUE, which turns blank input into
' Nothing and stores it in VALUE_MAIN. The Obsolete VALUE_COMPUTED and VALUE_MAIN setters are
' protected, so outside code can read them but sets the value only through VALUE. Language rows
' are added with AttachLanguageEntity and read from LanguageView as a copied list, while Format
' and ConfigurationalEntity both come from the RndvAu navigation property.
Imports RnD.Common
Imports RnD.Common.Enums.EnumExtensions
Imports RnD.Common.History


<Model.EF.Attributes.HistoryTable(GetType(RndvCompHs)), Model.EF.Attributes.HistoryDetails(GetType(RndvCompAuHsDetails))>
Partial Public Class RndvCompAu
    Inherits BaseEntity
    Implements Common.Interfaces.IFilterableEntity, Common.Interfaces.IHasLocalizableValue, Common.Interfaces.IAttributeEntity, IAuditable, Common.Interfaces.IHasAuditableEntity
    Implements IHasAttributeEntity(Of RndvAu)

    ''' <summary>
    ''' History starts enabled and the language collection starts as an empty HashSet, so
    ''' AttachLanguageEntity can add to a new instance; the private temp copy is seeded from
    ''' VALUE_COMPUTED.
    ''' </summary>
    Sub New()
        VALUE_COMPUTED_TEMP = VALUE_COMPUTED
        EnableHistory = True
        RndvCompAuLang = New HashSet(Of RndvCompAuLang)
    End Sub
  
    Private ReadOnly Property ConfigurationalEntity As Common.Interfaces.IParentOfFilterableEntity Implements Common.Interfaces.IFilterableEntity.ConfigurationalEntity
        Get
            ' Returns Nothing while the RndvAu navigation property is unset.
            Return RndvAu
        End Get
    End Property


    Private Property VALUE_COMPUTED_TEMP As String

    Public Property VALUE As String Implements Common.Interfaces.IAttributeEntity.VALUE, Common.Interfaces.IHasLocalizableValue.VALUE
        Get
            Return VALUE_MAIN
        End Get
        Set(value As String)
            ' Empty or whitespace-only input is stored as Nothing, so both "" and "   " leave
            ' VALUE_MAIN as Nothing.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            VALUE_MAIN = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements Common.Interfaces.IEntityWithFormat.Format
        Get
            ' Falls back to an empty string rather than Nothing when no RndvAu is linked.
            Return If(RndvAu IsNot Nothing, RndvAu.FORMAT, String.Empty)
        End Get
    End Property

    <Model.EF.Attributes.IgnoreSerialization> Private Property AddLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of Common.Interfaces.ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' ToList builds a new list on each call, so adding to the result does not change
            ' RndvCompAuLang; use AttachLanguageEntity for that.
            Return RndvCompAuLang.Cast(Of Common.Interfaces.ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As Common.Interfaces.ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored; any ILanguageEntity that is not an RndvCompAuLang makes
        ' DirectCast throw InvalidCastException.
        If aLangEntity IsNot Nothing Then RndvCompAuLang.Add(DirectCast(aLangEntity, RndvCompAuLang))
    End Sub

    Public Property CP As Decimal
    ''' <summary>
    ''' ROOT_PARENT_ID has no field of its own: it reads and writes _CP, the backing field of the
    ''' auto-property CP, so setting either one changes both.
    ''' </summary>
    <Model.EF.Attributes.EntityKey(1)>
    Public Property ROOT_PARENT_ID As Decimal Implements Common.Interfaces.IAttributeEntity.ROOT_PARENT_ID
		Get
			Return _CP
		End Get
		Set(value As Decimal)
			_CP = value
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
    ''' By their EntityKey numbers the five key members rank ROOT_PARENT_ID 1, VERSION 2, AUSEQ 3,
    ''' AU_VERSION 4 and AU 5, which differs from their declaration order.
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
            ' Every assignment also refreshes VALUE_COMPUTED_TEMP, keeping the private copy equal
            ' to the last computed value set.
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
            ' Once mWHAT holds the THIS_ENTITY description, later assignments are dropped, so that
            ' marker cannot be overwritten; while mWHAT is unset or holds anything else, the new
            ' value is taken.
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

    Public ReadOnly Property AuditableEntity As IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            ' The entity serves as its own audit record, so audit fields are read from and written
            ' to this instance.
            Return Me
        End Get
    End Property

	Public Overridable Property RndvComp As RndvComp
	Public Overridable Property RndvAu As RndvAu Implements IHasAttributeEntity(Of RndvAu).RndvAu
	Public Overridable Property RndvCompAuLang As ICollection(Of RndvCompAuLang)
 
    Public Overrides Function ToString() As String
        ' The text form comes from RnDConnection.GetStringFunction applied to this instance.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
