' Adds language-aware text handling to the contact entity. The properties II_SHORT_DESC, VALUE and
' DSP_TITLE read and write the main column when UpdateLanguageInstanceDelegate is Nothing. Once
' that delegate is assigned, they read the computed value instead, and each write also calls the
' delegate with the property's metadata. The constructor seeds the private VALUE cache from
' IIVALUE_COMPUTED, and the IIVALUE_COMPUTED setter in the other part keeps that cache in step.
' Language variants are read through LanguageView and added through AttachLanguageEntity.
Imports System.ComponentModel
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.MetaData

Partial Public Class RndvContactIi

  Public Sub New()
    ' Seeds the cache so VALUE returns the stored computed text before any setter has run.
    IIVALUE_COMPUTED_TEMP = IIVALUE_COMPUTED
  End Sub
  <Attributes.IgnoreTrack>
  Public Property II_SHORT_DESC As String
    Get
      ' With a delegate assigned the computed column is returned; without one, the main column.
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return II_SHORT_DESC_COMPUTED
      Else
        Return II_SHORT_DESC_MAIN
      End If
    End Get
    Set(value As String)
      ' Blank or whitespace input such as "  " becomes Nothing, so empty text never reaches the
      ' column or the delegate.
      If String.IsNullOrWhiteSpace(value) Then value = Nothing
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        ' Single throws unless exactly one localizable property of RndvContactIi is named
        ' II_SHORT_DESC, so this name must match the metadata cache.
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvContactIi").Single(Function(x) x.Name = "II_SHORT_DESC"), value, Me)
      Else
        II_SHORT_DESC_MAIN = value
      End If
      ' Written in both branches so the next get in delegate mode returns the value just set.
      II_SHORT_DESC_COMPUTED = value
    End Set
  End Property

  ''' <summary>
  ''' Stands in for IIVALUE_COMPUTED, whose setter is Protected, so VALUE can keep the computed text
  ''' current in delegate mode.
  ''' </summary>
  Private Property IIVALUE_COMPUTED_TEMP As String

  <Attributes.IgnoreTrack>
  Public Property VALUE As String Implements IHasLocalizableValue.VALUE
    Get
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return IIVALUE_COMPUTED_TEMP
      Else
        Return IIVALUE_MAIN
      End If
    End Get
    Set(value As String)
      If String.IsNullOrWhiteSpace(value) Then value = Nothing
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvContactIi").Single(Function(x) x.Name = "IIVALUE"), value, Me)
      Else
        IIVALUE_MAIN = value
      End If
      IIVALUE_COMPUTED_TEMP = value
    End Set
  End Property

  <Attributes.IgnoreTrack>
  Public Property DSP_TITLE As String
    Get
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return DSP_TITLE_COMPUTED
      Else
        Return DSP_TITLE_MAIN
      End If
    End Get
    Set(value As String)
      If String.IsNullOrWhiteSpace(value) Then value = Nothing
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvContactIi").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
      Else
        DSP_TITLE_MAIN = value
      End If
      DSP_TITLE_COMPUTED = value
    End Set
  End Property

  ''' <summary>
  ''' Falls back to an empty string when no RndvIe is linked.
  ''' </summary>
  Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
    Get
      If Me.RndvIe IsNot Nothing Then
        Return Me.RndvIe.FORMAT
      Else
        Return String.Empty
      End If
    End Get
  End Property

  <Attributes.IgnoreSerialization>
  Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

  ' Liste für die Language-Entities vom Typ ILanguageEntity
  Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
    Get
      ' Builds a new list on each call, so adding to the result does not change RndvContactIiLang.
      Return RndvContactIiLang.Cast(Of ILanguageEntity).ToList
    End Get
  End Property

  ' Verbinden einer geladenen Sprachvariante mit dem Legacy-Entity
  Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    ' Nothing is ignored; any other entity is converted to the collection's element type when
    ' added, so it must be a RndvContactIiLang.
    If aLangEntity IsNot Nothing Then
      RndvContactIiLang.Add(aLangEntity)
    End If
  End Sub

End Class
