Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Partial Public Class RndvCsAu
  Inherits BaseEntity
  Implements IHasLocalizableValue, IAttributeEntity, IEntityWithFormat

  ''' <summary>
  ''' temp value of VALUE_COMPUTED, for replacement of localized values if exist.
  ''' </summary>
  Private Property VALUE_COMPUTED_TEMP As String = VALUE_COMPUTED

  ''' <exclude />
  Public Sub New()
    RndvCsAuLang = New HashSet(Of RndvCsAuLang)()
  End Sub

#Region "Localization"

  ''' <summary>
  ''' field for localizable values in case when config is not defined
  ''' </summary>
  Public Property VALUE As String Implements IHasLocalizableValue.VALUE, IAttributeEntityWithoutRootId.VALUE
    Get
      ' Always returns VALUE_MAIN, whether or not a language delegate is set.
      Return VALUE_MAIN
    End Get
    Set(newValue As String)
      ' Blank or whitespace-only input is stored as Nothing, so "" and "   " both leave
      ' VALUE_MAIN null.
      If String.IsNullOrWhiteSpace(newValue) Then newValue = Nothing
      VALUE_MAIN = newValue
    End Set
  End Property

  ''' <summary>
  ''' Returns the format of the related AU, or an empty string if there is none.
  ''' </summary>
  Private ReadOnly Property IEntityWithFormat_Format As String Implements IEntityWithFormat.Format
    Get
      If RndvAu IsNot Nothing Then
        Return RndvAu.FORMAT
      Else
        ' With no related AU, callers get String.Empty rather than Nothing.
        Return String.Empty
      End If
    End Get
  End Property

  Public Property AddLanguageInstanceDelegate As AddLanguageInstance
  ''' <summary>
  ''' Add Language instance to list
  ''' </summary>
  <IgnoreSerialization>
  Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Get
      Return _AddLanguageInstanceDelegate
    End Get
    Set(value As AddLanguageInstance)
      _AddLanguageInstanceDelegate = value
    End Set
  End Property

  ''' <summary>
  ''' Returns language instances
  ''' </summary>
  Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
    Get
      ' ToList returns a new list on each call, so items added to it are not attached. Use
      ' AttachLanguageEntity instead.
      Return Me.RndvCsAuLang.Cast(Of ILanguageEntity).ToList
    End Get
  End Property

  ''' <summary>
  ''' attaching the language instance
  ''' </summary>
  ''' <param name="aLangEntity"></param>
  Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    If aLangEntity IsNot Nothing Then
      ' Nothing is ignored. The argument is narrowed to RndvCsAuLang on add, so any other
      ' ILanguageEntity fails at run time. While this is still the constructor's HashSet,
      ' re-adding an equal item does nothing.
      Me.RndvCsAuLang.Add(aLangEntity)
    End If
  End Sub

  Public Property CS As Decimal
  ''' <summary>
  ''' Version independent code for Audit trails and history table. It stands for 'CS'
  ''' </summary>
  <EntityKey(1)>
  Public Property ROOT_PARENT_ID As Decimal Implements IAttributeEntity.ROOT_PARENT_ID
    Get
      ' Key part 1, stored in the _CS field.
      Return _CS
    End Get
    Set(ByVal value As Decimal)
      _CS = value
    End Set
  End Property

  Public Property AU As Decimal Implements IAttributeEntityBase.AU

  Public Property AU_VERSION As Decimal Implements IAttributeEntityBase.AU_VERSION

  Public Property AUSEQ As Decimal Implements IAttributeEntityWithoutRootId.AUSEQ

#End Region

  Private _VALUE_COMPUTED As String
  ''' <summary>
  ''' before inserting the AU value must be looked up as language depending and need to be validated. If invalid for language it will be replaced with a default value.
  ''' This value can be: <br />
  ''' 1. The Language mandatory value in the attribute language<br/>
  ''' 2. The Main language if value is empty<br/>  
  ''' 3. the attribute format value ('XXX')<br/>
  ''' 4. the original processed input value<br/>  
  ''' </summary>
  <Obsolete>
  Public Property VALUE_COMPUTED As String
    Get
      Return _VALUE_COMPUTED
    End Get
    Protected Set(value As String)
      _VALUE_COMPUTED = value
      ' Keeps VALUE_COMPUTED_TEMP in step with every write. Its initializer only captured the
      ' value at construction.
      VALUE_COMPUTED_TEMP = value
    End Set
  End Property

  Private _VALUE_MAIN As String
  ''' <summary>
  ''' Stores the raw processed value of the value of VALUE_COMPUTED into the default Base language, not the real Main Language.
  ''' </summary>
  <Obsolete>
  Public Overloads Property VALUE_MAIN As String
    Get
      Return _VALUE_MAIN
    End Get
    Protected Set(value As String)
      _VALUE_MAIN = value
    End Set
  End Property

  ''' <summary>
  ''' Identity predecessor for AUDIT trail
  ''' </summary>
  Public Overridable Property RndvAu() As RndvAu

  Public Overridable Property RndvCsAuLang() As ICollection(Of RndvCsAuLang)

  ''' <exclude />
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
