Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes

Partial Public Class RndvDcTp
  Inherits BaseEntity
  Implements IHasLanguageEntity

  ''' <exclude />
  Public Sub New()
    ' All three collections are created here, so a new entity has empty, non-null navigation
    ' sets.
    RndvDc = New HashSet(Of RndvDc)()
    RndvObDcTp = New HashSet(Of RndvObDcTp)()
    RndvDcTpLang = New HashSet(Of RndvDcTpLang)()
  End Sub

  ''' <summary>
  ''' field for localizable values in case when config is not defined
  ''' </summary>
  <IgnoreTrack>
  Public Property DESCRIPTION As String
    Get
      ' Only the presence of the language delegate decides the source. Without one,
      ' DESCRIPTION_MAIN is returned even if DESCRIPTION_COMPUTED differs.
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        ' it is initialized on validate, so DESCRIPTION_COMPUTED is used when language is defined
        Return DESCRIPTION_COMPUTED
      Else
        Return DESCRIPTION_MAIN
      End If
    End Get
    Set(value As String)
      ' A whitespace-only description becomes Nothing before it reaches the delegate or either
      ' field.
      If String.IsNullOrWhiteSpace(value) Then value = Nothing
      ' After either branch, DESCRIPTION_COMPUTED is set to the same value, and the getter reads
      ' that field while a delegate is set.
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        ' Single throws unless exactly one localizable RndvDcTp property is named "DESCRIPTION",
        ' so this string must match the property name. DESCRIPTION_MAIN is not written on this
        ' path.
        UpdateLanguageInstanceDelegate.Invoke(
              LanguageMetadataCache.LocalizableProperties(NameOf(RndvDcTp)).Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
      Else
        DESCRIPTION_MAIN = value
      End If
      ' it is initialized on validate, so DESCRIPTION_COMPUTED is used when language is defined
      DESCRIPTION_COMPUTED = value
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
      ' ToList gives a new list per call, so adding to it does not attach anything.
      Return Me.RndvDcTpLang.Cast(Of ILanguageEntity).ToList
    End Get
  End Property

  ''' <summary>
  ''' attaching the language instance
  ''' </summary>
  ''' <param name="aLangEntity"></param>
  Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    If aLangEntity IsNot Nothing Then
      ' Nothing is ignored. The argument is narrowed to RndvDcTpLang on add, so any other
      ' ILanguageEntity fails at run time.
      Me.RndvDcTpLang.Add(aLangEntity)
    End If
  End Sub

  Private _DC_TP As Decimal
  ''' <summary>
  ''' Version independent code for Audit trails and history table. It stands for 'DC_TP'
  ''' </summary>
  <EntityKey(1)>
  Public Property DC_TP As Decimal
    Get
      Return _DC_TP
    End Get
    Set(ByVal value As Decimal)
      _DC_TP = value
    End Set
  End Property

#Region "Localization"

  Private _DESCRIPTION_COMPUTED As String
  ''' <summary>
  ''' before inserting the DESCRIPTION value must be looked up as language depending and need to be validated. If invalid for language it will be replaced with a default value.
  ''' This value can be: <br />
  ''' 1. The Language mandatory value in the attribute language<br/>
  ''' 2. The Main language if value is empty<br/>  
  ''' 3. the attribute format value ('XXX')<br/>
  ''' 4. the original processed input value<br/>  
  ''' </summary>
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
  ''' <summary>
  ''' Stores the raw processed value of the value of DESCRIPTION_COMPUTED into the default Base language, not the real Main Language.
  ''' </summary>
  <Obsolete>
  Public Overloads Property DESCRIPTION_MAIN As String
    Get
      Return _DESCRIPTION_MAIN
    End Get
    Protected Set(value As String)
      _DESCRIPTION_MAIN = value
    End Set
  End Property

#End Region

  Public Property DC_UC() As String

  Public Overridable Property RndvDc() As ICollection(Of RndvDc)

  Public Overridable Property RndvObDcTp() As ICollection(Of RndvObDcTp)

  Public Overridable Property RndvDcTpLang() As ICollection(Of RndvDcTpLang)

  ''' <exclude />
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class
