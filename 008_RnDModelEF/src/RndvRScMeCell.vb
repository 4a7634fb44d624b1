' Adds localization to the cell: DSP_TITLE and VALUE_S either pass each write to an attached
' language delegate or store it in the main columns. Whether UpdateLanguageInstanceDelegate is set
' decides which store the getters read. A mapping pairs this cell's language properties with those
' of the parent cell's language rows, and the parent is reached through RndvScMeCell. Language
' rows are exposed as a copied list and added only through AttachLanguageEntity.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Enums

Partial Class RndvRScMeCell
    Inherits BaseEntity
    Implements IEventRules
    Implements IHasLanguageEntity
    Implements IHasParentLanguageEntity

#Region "Attributes"

    Private Overloads ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return Me.RndvScMeCell
        End Get
    End Property

#Region "Localizable Properties Mapping"

    <MetaData.LocalizableMappingsPetaPoco>
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The dictionary is cached under the class name, and each language property is paired
            ' with the property of the same name on the parent's language type.
            Return Common.MetaData.LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(GetType(RndvRScMeCell).Name,
                New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From {
                    {GetType(RndvRScMeCellLang).GetProperty("DSP_TITLE"),
                     GetType(RndvScMeCellLang).GetProperty("DSP_TITLE")},
                    {GetType(RndvRScMeCellLang).GetProperty("VALUE_S"),
                     GetType(RndvScMeCellLang).GetProperty("VALUE_S")}
                })
        End Get
    End Property

#End Region ' Localizable Properties Mapping

    <Attributes.IgnoreTrack>
    Public Property DSP_TITLE As String
        Get
            ' In language mode the getter returns the last value written through this property,
            ' not the main column.
            Return If(UpdateLanguageInstanceDelegate IsNot Nothing, DSP_TITLE_COMPUTED, DSP_TITLE_MAIN)
        End Get
        Set(value As String)
            ' Blank input such as "  " is stored as Nothing, so empty text and missing text are
            ' never told apart.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless the metadata cache lists exactly one DSP_TITLE entry for
                ' this class.
                UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvRScMeCell").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
            Else
                DSP_TITLE_MAIN = value
            End If
            ' This runs in both branches, so the getter in language mode always shows the value
            ' just set.
            DSP_TITLE_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' VALUE_S writes only this shadow value, so VALUE_S_COMPUTED keeps whatever it held before.
    ''' </summary>
    Private Property VALUE_S_COMPUTED_TEMP As String

    <Attributes.IgnoreTrack>
    Public Property VALUE_S As String
        Get
            Return If(UpdateLanguageInstanceDelegate IsNot Nothing, VALUE_S_COMPUTED_TEMP, VALUE_S_MAIN)
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvRScMeCell").Single(Function(x) x.Name = "VALUE_S"), value, Me)
            Else
                VALUE_S_MAIN = value
            End If
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

    ''' <summary>
    ''' Attaching a delegate switches both localized properties from the main columns to language
    ''' handling, and the delegate is left out of serialization.
    ''' </summary>
    <Attributes.IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance _
        Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    <MetaData.LocalizableMappingsPetaPoco>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' ToList returns a new list, so adding to it does not change RndvRScMeCellLang.
            Return Me.RndvRScMeCellLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

#End Region ' Attributes ################################################################################

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity

        ' Nothing is ignored; any other argument must be a RndvRScMeCellLang instance to be added
        ' to the typed collection.
        If aLangEntity IsNot Nothing Then
            Me.RndvRScMeCellLang.Add(aLangEntity)
        End If

    End Sub

End Class
