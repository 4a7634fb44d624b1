Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

Partial Public Class RndvCsCn
  Inherits BaseEntity
  Implements IHasLanguageEntity

  ''' <summary>
  ''' field for localizable values in case when config is not defined
  ''' </summary>
  <IgnoreTrack>
  Public Property CN_SHORT_DESC As String
    Get
      ' Only the presence of the language delegate decides which field is read. Without a
      ' delegate, CN_SHORT_DESC_MAIN is returned even if CN_SHORT_DESC_COMPUTED holds something
      ' else.
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        ' it is initialized on validate, so CN_SHORT_DESC_COMPUTED is used when language is defined
        Return CN_SHORT_DESC_COMPUTED
      Else
        Return CN_SHORT_DESC_MAIN
      End If
    End Get
    Set(value As String)
      ' A whitespace-only description becomes Nothing before it reaches the delegate or either
      ' backing field.
      If String.IsNullOrWhiteSpace(value) Then value = Nothing
      ' Both branches then assign CN_SHORT_DESC_COMPUTED, and the getter reads that field while
      ' a delegate is set, so the getter returns the value just assigned.
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        ' Single throws unless the metadata cache holds exactly one localizable RndvCsCn
        ' property named "CN_SHORT_DESC", so this string must match the property name.
        ' CN_SHORT_DESC_MAIN is left unchanged on this path.
        UpdateLanguageInstanceDelegate.Invoke(
              LanguageMetadataCache.LocalizableProperties(NameOf(RndvCsCn)).Single(Function(x) x.Name = "CN_SHORT_DESC"), value, Me)
      Else
        CN_SHORT_DESC_MAIN = value
      End If
      ' it is initialized on validate, so CN_SHORT_DESC_COMPUTED is used when language is defined
      CN_SHORT_DESC_COMPUTED = value
    End Set
  End Property

  ''' <summary>
  ''' temp value of VALUE_COMPUTED, for replacement of localized values if exist.
  ''' </summary>
  Private Property VALUE_COMPUTED_TEMP As String = VALUE_COMPUTED

  ''' <exclude />
  Public Sub New()
    ' All three collections are created here, so a new entity has empty, non-null navigation
    ' sets before anything is loaded.
    RndvPtCsCn = New HashSet(Of RndvPtCsCn)()
    RndvSdCsCn = New HashSet(Of RndvSdCsCn)()
    RndvCsCnLang = New HashSet(Of RndvCsCnLang)()
  End Sub

  ''' <summary>
  ''' The visible value, which should be for editing and viewing.
  ''' </summary>
  <IgnoreTrack>
  Public Property VALUE As String
    Get
      ' Unlike CN_SHORT_DESC, this getter ignores the language delegate and always reads
      ' VALUE_MAIN.
      Return VALUE_MAIN
    End Get
    Set(newValue As String)
      ' Blank or whitespace-only input is stored as Nothing, not as an empty string.
      If String.IsNullOrWhiteSpace(newValue) Then newValue = Nothing
      VALUE_MAIN = newValue
    End Set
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
      ' ToList builds a new list on every call, so adding to the result does not change
      ' RndvCsCnLang.
      Return Me.RndvCsCnLang.Cast(Of ILanguageEntity).ToList
    End Get
  End Property

  ''' <summary>
  ''' attaching the language instance
  ''' </summary>
  ''' <param name="aLangEntity"></param>
  Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    If aLangEntity IsNot Nothing Then
      ' Nothing is skipped. The argument is narrowed to RndvCsCnLang on add, so any other
      ' ILanguageEntity fails at run time.
      Me.RndvCsCnLang.Add(aLangEntity)
    End If
  End Sub

  Private _CS As Decimal
  ''' <summary>
  ''' Version independent code for Audit trails and history table. It stands for 'CS'
  ''' </summary>
  <EntityKey(1)>
  Public Property CS As Decimal
    Get
      Return _CS
    End Get
    Set(ByVal value As Decimal)
      _CS = value
    End Set
  End Property

  Private _CN As Decimal
  ''' <summary>
  ''' Version independent code for Audit trails and history table. It stands for 'CN'
  ''' </summary>
  <EntityKey(2)>
  Public Property CN As Decimal
    Get
      Return _CN
    End Get
    Set(ByVal value As Decimal)
      _CN = value
    End Set
  End Property

#Region "Localization"

  Private _CN_SHORT_DESC_COMPUTED As String
  ''' <summary>
  ''' before inserting the CN_SHORT_DESC value must be looked up as language depending and need to be validated. If invalid for language it will be replaced with a default value.
  ''' This value can be: <br />
  ''' 1. The Language mandatory value in the attribute language<br/>
  ''' 2. The Main language if value is empty<br/>  
  ''' 3. the attribute format value ('XXX')<br/>
  ''' 4. the original processed input value<br/>  
  ''' </summary>
  <Obsolete>
  Public Property CN_SHORT_DESC_COMPUTED As String
    Get
      Return _CN_SHORT_DESC_COMPUTED
    End Get
    Protected Set(value As String)
      _CN_SHORT_DESC_COMPUTED = value
    End Set
  End Property

  Private _CN_SHORT_DESC_MAIN As String
  ''' <summary>
  ''' Stores the raw processed value of the value of CN_SHORT_DESC_COMPUTED into the default Base language, not the real Main Language.
  ''' </summary>
  <Obsolete>
  Public Overloads Property CN_SHORT_DESC_MAIN As String
    Get
      Return _CN_SHORT_DESC_MAIN
    End Get
    Protected Set(value As String)
      _CN_SHORT_DESC_MAIN = value
    End Set
  End Property

  Private _CNSEQ As Decimal
  ''' <summary>
  ''' Version independent code for Audit trails and history table. It stands for 'CNSEQ'
  ''' </summary>
  <EntityKey(5)>
  Public Property CNSEQ As Decimal
    Get
      Return _CNSEQ
    End Get
    Set(ByVal value As Decimal)
      _CNSEQ = value
    End Set
  End Property

  Private _VALUE_COMPUTED As String
  ''' <summary>
  ''' before inserting the VALUE value must be looked up as language depending and need to be validated. If invalid for language it will be replaced with a default value.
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
      ' Every write to VALUE_COMPUTED also updates the temp copy. The temp's initializer only
      ' captured the value at construction.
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

#End Region

  Public Overridable Property RndvCn() As RndvCn

  Public Overridable Property RndvPtCsCn() As ICollection(Of RndvPtCsCn)

  Public Overridable Property RndvSdCsCn() As ICollection(Of RndvSdCsCn)

  Public Overridable Property RndvCsCnLang() As ICollection(Of RndvCsCnLang)

  ''' <exclude />
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class
