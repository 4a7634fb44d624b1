' Maintains per-language translations for localizable entities on an Entity Framework context. The
' default language (id 1) lives in a root entity's "<property>_MAIN" properties. Every other
' language lives in separate translation entities reached through the root's LanguageView, with
' their type given by a LanguageEntityTypeAttribute on that property. UpdateLanguageInstance
' writes one edited value into the main property or into the translation for the current data
' language, creating and attaching that translation when it is missing.
' TryGenerateLanguageEntities walks the Added entries and, through CopyLanguageInstances, clones
' the translations of a previous version or a parent, optionally taking values from an overriding
' entity, then fills main properties through CopyDefaultLanguage. The language id is resolved once
' per instance into mLanguageId, while PropertyInfo and attribute lookups sit in shared
' ConcurrentDictionary caches keyed by type and property names.
Imports System.Collections.Concurrent
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Core.Objects.ObjectContext
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Common.Utils
Imports RnD.Common.MetaData
Imports RnD.Model.EF.MetaData
Imports RnD.Model.EF.MetaData.EntityMetaData
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Enums
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Linq.Expressions
Imports LorriVio.Logger
Imports RnD.Model.EF.Attributes
Imports System.Reflection

Namespace DataLocalization

    Partial Public Class LanguageCreator
        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(LanguageCreator))

        ''' <summary>
        ''' Current data-language id, filled lazily on first use by UpdateLanguageInstance or the
        ''' LanguageId property and then kept for the life of this instance, so later changes to the
        ''' connection's language settings are not seen by it.
        ''' </summary>
        Private mLanguageId As Decimal? = Nothing
        ''' <summary>
        ''' Helper for hyperlink and component-list fields, created on first access through the
        ''' LanguageCreatorRndvIpIe property with the same connection.
        ''' </summary>
        Private mLanguageCreatorRndvIpIe As LanguageCreatorRndvIpIe = Nothing

        Private Property RnDConnection As RnDConnection

        ''' <summary>
        ''' Suffix that turns a localizable property name into the root entity's default-language
        ''' property, so DESCRIPTION is stored in DESCRIPTION_MAIN.
        ''' </summary>
        Public Const MainPropertySuffix As String = "_MAIN"

        ''' <summary>
        ''' Shared across all instances and threads. Key formats differ by caller
        ''' (TypeName_Property_MAIN in UpdateLanguageInstance and RemoveTranslations,
        ''' TypeName-Property_MAIN in CopyDefaultLanguage, plain concatenation plus __MAIN in
        ''' GetDefaultLanguageProperty), so one PropertyInfo may sit under several keys. A lookup
        ''' that finds no property caches Nothing under its key.
        ''' </summary>
        Private Shared ReadOnly mLanguagePropertiesCache As ConcurrentDictionary(Of String, PropertyInfo) = New ConcurrentDictionary(Of String, PropertyInfo)()

        ''' <summary>
        ''' Keyed by the simple type name only, so the attribute found for the first type with a
        ''' given Name is reused for every type sharing that Name.
        ''' </summary>
        Private Shared ReadOnly mLanguageEntityAttributeCache As ConcurrentDictionary(Of String, LanguageEntityTypeAttribute) = New ConcurrentDictionary(Of String, LanguageEntityTypeAttribute)()

        Public Sub New(aRnDConnection As RnDConnection)
            Me.RnDConnection = aRnDConnection
        End Sub

        ''' <summary>
        ''' Resolves the data language in order: an explicit DataLanguage short description, then,
        ''' unless UseDataLanguagePref is Null, the user's DataLanguage preference, and otherwise 1,
        ''' which the rest of the class treats as the default language held in _MAIN properties.
        ''' </summary>
        Public Function GetLanguageId() As Decimal

            Dim lReturn As Decimal = 1

            If Not String.IsNullOrEmpty(RnDConnection.DataLanguage) Then

                ' Entities already tracked by the context are searched first, so a language loaded
                ' earlier costs no query; SingleOrDefault throws if two rows share the short
                ' description.
                Dim lLanguage As RndvLang = RnDConnection.RndvLang.Local.SingleOrDefault(Function(x) x.SHORT_DESC = RnDConnection.DataLanguage)

                If lLanguage Is Nothing Then
                    ' Falls back to a database query when the language is not in the local cache
                    ' yet.
                    lLanguage = RnDConnection.RndvLang.SingleOrDefault(Function(x) x.SHORT_DESC = RnDConnection.DataLanguage)
                End If

                If lLanguage IsNot Nothing Then
                    Return lLanguage.LANGUAGE
                End If
            End If

            ' An unknown DataLanguage also reaches this point, so it falls through to the
            ' preference lookup or to the default of 1.
            If RnDConnection.UseDataLanguagePref = NullableBool.Null Then
                Return lReturn
            End If

            ' SingleOrDefault throws when the preference list returns more than one row; no row
            ' keeps the default of 1.
            Dim lRndfGetUsTkPrefList_Result As RndfGetUsTkPrefList_Result = RnDConnection.RndfGetUsPrefList("us", "DataLanguage").SingleOrDefault

            If Not lRndfGetUsTkPrefList_Result Is Nothing Then
                ' PREF_VALUE must hold text that Decimal.Parse accepts under the current culture,
                ' otherwise this call throws.
                lReturn = Decimal.Parse(lRndfGetUsTkPrefList_Result.PREF_VALUE)
            End If

            Return lReturn
        End Function

        ''' <summary>
        ''' Writes one edited value into the right language slot of aRootEntity. Example with
        ''' language 2, DESCRIPTION_MAIN already "Hello" and no language-2 translation: setting
        ''' "Hello" changes nothing, while setting "Hallo" keeps the main value and creates a
        ''' language-2 translation holding "Hallo". If DESCRIPTION_MAIN were empty, "Hallo" would go
        ''' into both.
        ''' </summary>
        Public Sub UpdateLanguageInstance(aChangedProperty As PropertyInfo, aValue As String, aRootEntity As IHasLanguageEntity)
            ' Resolved only once per instance; see mLanguageId.
            If Not mLanguageId.HasValue Then
                mLanguageId = GetLanguageId()
            End If

            ' An empty or whitespace value clears this property in every translation and in the
            ' main property, whatever the current language is.
            If String.IsNullOrWhiteSpace(aValue) Then
                RemoveTranslations(aRootEntity, aChangedProperty, aValue)
                Return
            End If

            ' Stays True unless the entity exposes a localizable value whose Format marks it as
            ' not localizable.
            Dim lIsLocalized As Boolean = True

            ' Maybe some intermediate complex attributes not yet casted 
            Dim lRootHasLocalizableValue As IHasLocalizableValue = TryCast(aRootEntity, IHasLocalizableValue)

            If lRootHasLocalizableValue IsNot Nothing Then
                ' Casted and not localizable
                If aChangedProperty.Name.Contains("VALUE") Then
                    ' Only properties whose name contains VALUE are checked; for them the first
                    ' character of Format decides, see IsValueLocalizable.
                    lIsLocalized = IsValueLocalizable(lRootHasLocalizableValue)
                End If
            End If
            ' For any simple attribute and
            ' all descriptions only the default language will be used

            Dim lLocalizableType As Type = GetObjectType(aRootEntity.[GetType]())

            ' The default language, or a value that is not localizable, goes straight into the
            ' _MAIN property, and no translation entity is read or created.
            If mLanguageId.Value = 1 OrElse Not lIsLocalized Then
                ' Sets default language.
                Dim lMainProperty As PropertyInfo = mLanguagePropertiesCache.GetOrAdd(lLocalizableType.Name + "_" + aChangedProperty.Name & MainPropertySuffix, Function(str) lLocalizableType.GetProperty(aChangedProperty.Name + MainPropertySuffix, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic))


                ' Convert.ChangeType turns the incoming string into the main property's declared
                ' type, so a non-string main property receives a converted value, or the call
                ' throws if the text does not convert.
                lMainProperty.SetValue(aRootEntity, Convert.ChangeType(aValue, lMainProperty.PropertyType))
                Return
            End If

            ' Finds entity with corresponding language id.
            Dim lLanguageEntityInstance As ILanguageEntity = aRootEntity.LanguageView.SingleOrDefault(Function(x) x.LanguageId = mLanguageId.Value)

            ' Supplies the translation entity type declared on the root's LanguageView property;
            ' needed only when a translation may have to be created.
            Dim lLanguageEntityAttribute As LanguageEntityTypeAttribute = GetLanguageType(lLocalizableType, aRootEntity)

            ' Sets default language.
            Dim lMainLanguageProperty As PropertyInfo = mLanguagePropertiesCache.GetOrAdd(lLocalizableType.Name + "_" + aChangedProperty.Name + MainPropertySuffix, Function(str) lLocalizableType.GetProperty(aChangedProperty.Name + MainPropertySuffix, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic))
            ' Current default-language value, read before deciding whether a translation is needed
            ' at all.
            Dim lMainLanguageValue As Object = lMainLanguageProperty.GetValue(aRootEntity)

            ' Do not create new instance(translation) when value exists and main language is changed.
            If lMainLanguageValue IsNot Nothing AndAlso lLanguageEntityInstance Is Nothing AndAlso lMainLanguageValue.ToString() = aValue Then
                Return
            End If
            ' Saves on root entity the default language value.
            If lMainLanguageValue Is Nothing OrElse String.IsNullOrWhiteSpace(lMainLanguageValue.ToString()) Then
                ' An empty main value is filled with the same text too, so the default slot does
                ' not stay blank when the first value arrives in another language.
                lMainLanguageProperty.SetValue(aRootEntity, Convert.ChangeType(aValue, lMainLanguageProperty.PropertyType))
            End If
            ' The translation type must declare a property with the same name as the changed root
            ' property; the search includes non-public members.
            Dim lLanguageProperty As PropertyInfo = GetObjectType(lLanguageEntityAttribute.LanguageEntityType).GetProperty(aChangedProperty.Name, CType(BindingFlags.Public + BindingFlags.Instance + BindingFlags.NonPublic, BindingFlags))

            If lLanguageEntityInstance Is Nothing Then
                ' Creates (if doesn't exist) translation for specific language.
                Dim lLanguageEntity As ILanguageEntity = CType(Activator.CreateInstance(lLanguageEntityAttribute.LanguageEntityType), ILanguageEntity)
                ' Fills the new translation's keys from the root entity before the language id and
                ' value are set and the entity is added.
                MapPrimaryKeys(aRootEntity, lLanguageEntity)
                lLanguageEntity.LanguageId = mLanguageId.Value
                lLanguageProperty.SetValue(lLanguageEntity, aValue)
                ' Adds translation entity to database.
                RnDConnection.[Set](lLanguageEntityAttribute.LanguageEntityType).Add(lLanguageEntity)
                ' Attaches translation entity to parent(translated) entity.
                aRootEntity.AttachLanguageEntity(lLanguageEntity)
            Else
                ' Set value to corresponding translation.
                lLanguageProperty.SetValue(lLanguageEntityInstance, aValue)
            End If
        End Sub

        ''' <summary>
        ''' For each Added entity it clones the translations of its predecessor: same ID and VERSION
        ''' minus one, found only among entities already loaded into the local DbSet. Independently,
        ''' it clones those of the ParentView of entities implementing IHasParentLanguageEntity. An
        ''' entity implementing both interfaces goes through both copies.
        ''' </summary>
        Public Sub TryGenerateLanguageEntities()
            For Each lEntity In RnDConnection.ChangeTracker.Entries().Where(Function(lEntry) lEntry.State = EntityState.Added)

                Dim lVersionedEntity As IConfEntityWithNumericId = TryCast(lEntity.Entity, IConfEntityWithNumericId)

                If lVersionedEntity IsNot Nothing Then
                    Dim lLocalizableType As Type = GetObjectType(lEntity.Entity.GetType())

                    Dim lLocalizableDbSet As DbSet = RnDConnection.[Set](lLocalizableType)

                    Dim lLocalizableParentEntity As IConfEntityWithNumericId
                    ' RndvPp rows must also match CONTEXT and all five CONTEXT_KEY values.
                    ' Example: an added RndvPp with ID 7 and VERSION 3 pairs with the local RndvPp
                    ' with ID 7 and VERSION 2 only when every context value is identical.
                    If GetObjectType(lVersionedEntity.[GetType]()) = GetType(RndvPp) Then
                        Dim lRndvPp As RndvPp = CType(lVersionedEntity, RndvPp)

                        lLocalizableParentEntity = lLocalizableDbSet.Local.OfType(Of RndvPp)().SingleOrDefault(Function(a) a.ID = lRndvPp.ID AndAlso a.VERSION = (lRndvPp.VERSION - 1) AndAlso a.CONTEXT = lRndvPp.CONTEXT AndAlso a.CONTEXT_KEY1 = lRndvPp.CONTEXT_KEY1 AndAlso a.CONTEXT_KEY2 = lRndvPp.CONTEXT_KEY2 AndAlso a.CONTEXT_KEY3 = lRndvPp.CONTEXT_KEY3 AndAlso a.CONTEXT_KEY4 = lRndvPp.CONTEXT_KEY4 AndAlso a.CONTEXT_KEY5 = lRndvPp.CONTEXT_KEY5)

                    Else
                        ' Only the local cache is searched, so a predecessor version that was
                        ' never loaded into this context is not found and nothing is copied for
                        ' it.
                        lLocalizableParentEntity = lLocalizableDbSet.Local.OfType(Of IConfEntityWithNumericId)().SingleOrDefault(Function(a) a.ID = lVersionedEntity.ID AndAlso a.VERSION = (lVersionedEntity.VERSION - 1))

                    End If

                    If lLocalizableParentEntity IsNot Nothing Then

                        Dim lLanguageEntityAttribute As LanguageEntityTypeAttribute = GetLanguageType(GetObjectType(lVersionedEntity.[GetType]()), lVersionedEntity)

                        ' Single throws if LocalizableLanguageProperties has no entry for this
                        ' type name.
                        Dim lLocalizableProperties As List(Of PropertyInfo) = LanguageMetadataCache.LocalizableLanguageProperties.[Single](Function(a) a.Key = lLocalizableType.Name).Value

                        ' Identity mapping: each localizable property is copied into the property
                        ' of the same name on the new translation.
                        Dim lLocalizablePropertyNameMapping = lLocalizableProperties.ToDictionary(Function(lLocalisableProperty) lLocalisableProperty, Function(lLocalisableProperty) lLocalisableProperty)

                        Dim lLanguageDbSet As DbSet = RnDConnection.[Set](lLanguageEntityAttribute.LanguageEntityType)

                        ' The predecessor version plays the parent role, so its translations are
                        ' the source for the added version's new translations.
                        CopyLanguageInstances(lVersionedEntity, lLocalizableParentEntity, lLanguageEntityAttribute.LanguageEntityType, lLocalizablePropertyNameMapping, lLanguageDbSet)
                    End If
                End If
                ' Handles sub entities copy (No language id)
                Dim lHasLanguageEntity As IHasParentLanguageEntity = TryCast(lEntity.Entity, IHasParentLanguageEntity)

                If lHasLanguageEntity IsNot Nothing Then
                    Dim lParentLanguageEntity As IHasLanguageEntity = lHasLanguageEntity.ParentView

                    If lParentLanguageEntity IsNot Nothing Then

                        Dim lLanguageEntityAttribute As LanguageEntityTypeAttribute = GetLanguageType(GetObjectType(lHasLanguageEntity.[GetType]()), lHasLanguageEntity)

                        Dim lLanguageDbSet As DbSet = RnDConnection.[Set](lLanguageEntityAttribute.LanguageEntityType)

                        ' Sub-entities supply their own mapping: keys name the target properties
                        ' on the new translation, values name the source properties read from the
                        ' parent's translations.
                        CopyLanguageInstances(lHasLanguageEntity, lParentLanguageEntity, lLanguageEntityAttribute.LanguageEntityType, lHasLanguageEntity.LocalizablePropertyNameMapping, lLanguageDbSet)

                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Creates a translation of aType for aRootEntity in language aLangId with its Value set
        ''' and adds it to aDbSet. Unlike UpdateLanguageInstance, it does not attach the result to
        ''' the root's LanguageView. aType must implement both ILanguageEntityHasValue and
        ''' ILanguageEntity for the casts to succeed.
        ''' </summary>
        Public Shared Function CreateLanguageEntityWithValue(aRootEntity As IHasLanguageEntity, aType As Type, aDbSet As DbSet, aValue As String, aLangId As Decimal) As ILanguageEntityHasValue

            Dim lLanguageEntityWithValue As ILanguageEntityHasValue = CType(Activator.CreateInstance(aType), ILanguageEntityHasValue)

            MapPrimaryKeys(aRootEntity, lLanguageEntityWithValue)

            CType(lLanguageEntityWithValue, ILanguageEntity).LanguageId = aLangId

            lLanguageEntityWithValue.Value = aValue

            aDbSet.Add(lLanguageEntityWithValue)

            Return lLanguageEntityWithValue

        End Function

        ''' <summary>
        ''' Returns the _MAIN property for the first localizable property of aLangEntityType whose
        ''' name contains aPropName1 or equals aPropName2. Example: with aPropName1 DESCRIPTION, a
        ''' localizable DSP_DESCRIPTION yields DSP_DESCRIPTION_MAIN. First throws when nothing
        ''' matches. A type without metadata yields Nothing, and that Nothing stays cached.
        ''' </summary>
        Public Shared Function GetDefaultLanguageProperty(aLangEntityType As Type, aPropName1 As String, aPropName2 As String) As PropertyInfo
            Return mLanguagePropertiesCache.GetOrAdd(aLangEntityType.Name & aPropName1 & aPropName2 & "__MAIN", Function(str)
                                                                                                                   Dim lLocalizableProperties As List(Of PropertyInfo) = Nothing
                                                                                                                   LanguageMetadataCache.LocalizableProperties.TryGetValue(aLangEntityType.Name, lLocalizableProperties)

                                                                                                                   If lLocalizableProperties IsNot Nothing Then
                                                                                                                       ' Callers in this class pass String.Empty as
                                                                                                                       ' aPropName2, which no real property name equals, so
                                                                                                                       ' in practice only the Contains test decides.
                                                                                                                       Dim lPropertyName As String = lLocalizableProperties.First(Function(x) x.Name.Contains(aPropName1) OrElse x.Name.Equals(aPropName2)).Name & MainPropertySuffix
                                                                                                                       Return aLangEntityType.GetProperty(lPropertyName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                                                                                                                   End If

                                                                                                                   Return Nothing
                                                                                                               End Function)

        End Function

        ''' <summary>
        ''' Reads the LanguageEntityTypeAttribute from the property matching aEntity.LanguageView,
        ''' found by name on aObjectType. Single throws when that property carries no such attribute
        ''' or more than one. The result is cached per type name, so aEntity only matters on the
        ''' first call for each name.
        ''' </summary>
        Public Shared Function GetLanguageType(aObjectType As Type, aEntity As IHasLanguageEntity) As LanguageEntityTypeAttribute

            Return mLanguageEntityAttributeCache.GetOrAdd(aObjectType.Name, Function(str) aObjectType.GetProperty(RnD.Common.Utils.GetPropertyName(Of ICollection(Of ILanguageEntity))(Function() aEntity.LanguageView), BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetCustomAttributes(Of LanguageEntityTypeAttribute)().Single())
        End Function

        ''' <summary>
        ''' Clears the changed property on every existing translation and resets the main property;
        ''' the translation entities themselves stay attached and are not deleted.
        ''' </summary>
        Private Sub RemoveTranslations(aEntity As IHasLanguageEntity, aChangedProperty As PropertyInfo, aNewValue As String)
            ' Copied into a list so the loop below works on a fixed snapshot of the translations.
            Dim lLanguageValues = aEntity.LanguageView.ToList()
            Dim lLocalizableType As Type = GetObjectType(aEntity.[GetType]())

            Dim lLanguageProperty As PropertyInfo = GetObjectType(GetLanguageType(lLocalizableType, aEntity).LanguageEntityType).GetProperty(aChangedProperty.Name, CType(BindingFlags.Public + BindingFlags.Instance + BindingFlags.NonPublic, BindingFlags))

            For Each lLanguageEntity As ILanguageEntity In lLanguageValues
                lLanguageProperty.SetValue(lLanguageEntity, Nothing)
            Next

            ' Same key format as UpdateLanguageInstance, so both methods share this cache entry.
            Dim lMainLanguageProperty As PropertyInfo = mLanguagePropertiesCache.GetOrAdd(lLocalizableType.Name + "_" + aChangedProperty.Name + MainPropertySuffix, Function(str) lLocalizableType.GetProperty(aChangedProperty.Name + MainPropertySuffix, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic))
            ' Saves on root entity the default language value.
            lMainLanguageProperty.SetValue(aEntity, Convert.ChangeType(Nothing, lMainLanguageProperty.PropertyType))
        End Sub

        ''' <summary>
        ''' For each translation of aParentEntity, creates a translation of aLocalizableEntity in
        ''' the same language unless one already exists. Each mapped property is filled from the
        ''' parent's translation or, for properties marked with CanBeOverridenAttribute, from the
        ''' overriding entity. The loop is skipped entirely when GetValuesAreEqualForAttributes
        ''' returns Null, but the remaining-language and default-language steps after it still run.
        ''' </summary>
        Private Sub CopyLanguageInstances(aLocalizableEntity As IHasLanguageEntity, aParentEntity As IHasLanguageEntity, aLanguageEntityType As Type, aLocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo), aDbSet As DbSet)
            Dim lValuesAreEqual As NullableBool = GetValuesAreEqualForAttributes(aLocalizableEntity, aParentEntity)

            Dim lLocalizableProperties As List(Of PropertyInfo) = LanguageMetadataCache.LocalizableProperties.Item(GetObjectType(aLocalizableEntity.[GetType]()).Name)

            Dim lParentLanguageViewValues = aParentEntity.LanguageView.ToList()

            Dim lOverridingIHasLanguage As IHasLanguageEntity = Nothing

            Dim lLocalizablePropertyNameMapping = aLocalizablePropertyNameMapping

            ' Attribute values cascade
            If (lParentLanguageViewValues Is Nothing OrElse lParentLanguageViewValues.Count = 0) AndAlso TypeOf aLocalizableEntity Is IHasOverridableLanguageEntity Then

                ' With no parent translations, the overridable parent's translations become the
                ' source. The mapping is narrowed to keys whose names appear among that entity's
                ' own properties, not those of its translation type.
                Dim lOverridableParentEntity As IHasLanguageEntity = CType(aLocalizableEntity, IHasOverridableLanguageEntity).OverridableParentView

                If (Not lOverridableParentEntity Is Nothing) Then

                    Dim lOverridableEntityProps = lOverridableParentEntity.[GetType]().GetProperties()

                    lParentLanguageViewValues = lOverridableParentEntity.LanguageView.ToList()

                    lLocalizablePropertyNameMapping = lLocalizablePropertyNameMapping.Where(Function(x) lOverridableEntityProps.Any(Function(y) y.Name = x.Key.Name)).ToDictionary(Function(x) x.Key, Function(x) x.Value)

                End If

            End If

            ' lParentLanguageViewValues may now come from the overridable parent instead of
            ' aParentEntity; SetLanguageEntityPropertyValue still reads from the current entry of
            ' this list.
            For Each lGlossaryLanguage As ILanguageEntity In lParentLanguageViewValues

                If lValuesAreEqual <> NullableBool.Null Then

                    ' Builds a detached candidate keyed like aLocalizableEntity, in the language
                    ' of this source translation.
                    Dim lCurrentRootLocalizableLanguage As ILanguageEntity = GetLanguageInstance(aLocalizableEntity, lGlossaryLanguage, aLanguageEntityType)

                    ' Tries to find Localizable Entity for the specific language in itself.
                    Dim lCurrentLanguageSearch As Object = aDbSet.Find(lCurrentRootLocalizableLanguage.GetPrimaryIds())

                    ' DbSet.Find looks at tracked entities first and then at the database, so an
                    ' existing translation in either place suppresses the copy and the candidate
                    ' is dropped.
                    If lCurrentLanguageSearch Is Nothing Then
                        For Each lProperty In lLocalizablePropertyNameMapping

                            ' Single throws unless lLocalizableProperties holds exactly one
                            ' property with this key's name.
                            Dim lAttribute As CanBeOverridenAttribute = lLocalizableProperties.[Single](Function(x) x.Name = lProperty.Key.Name).GetCustomAttribute(Of CanBeOverridenAttribute)(True)

                            If Not lAttribute Is Nothing Then
                                ' Overriding is possible attribute values
                                Dim lOverridingEntity As IHasLanguageEntity = CType(aLocalizableEntity, IHasOverridableLanguageEntity).OverridableParentView

                                ' With no overridable parent, this property is left unset on the
                                ' new translation instead of being copied from the parent.
                                If lOverridingEntity IsNot Nothing Then
                                    ' A non-empty default-language value on the overriding entity
                                    ' takes priority for every language. Otherwise its own
                                    ' translation in this language is tried next, and only when
                                    ' that is missing or empty does the parent's translation
                                    ' supply the value.
                                    Dim lIsOverridingInstancePropertyEmpty As Object = GetDefaultLanguageProperty(GetObjectType(lOverridingEntity.[GetType]()), lAttribute.PropertyName, String.Empty).GetValue(lOverridingEntity)

                                    If lIsOverridingInstancePropertyEmpty IsNot Nothing AndAlso Not String.IsNullOrEmpty(lIsOverridingInstancePropertyEmpty.ToString()) Then

                                        ' Remembered for the remaining-language pass and for
                                        ' CopyDefaultLanguage; when several properties or
                                        ' languages override, the last one assigned wins.
                                        lOverridingIHasLanguage = lOverridingEntity

                                        OverridePropertyValueForLinkElements(lOverridingEntity, lGlossaryLanguage, lCurrentRootLocalizableLanguage, lProperty, lAttribute)

                                    Else
                                        Dim lOverridingLanguageInstance As ILanguageEntity = lOverridingEntity.LanguageView.SingleOrDefault(Function(x) x.LanguageId = lGlossaryLanguage.LanguageId)

                                        If lOverridingLanguageInstance IsNot Nothing Then

                                            ' Looked up by the source name (the mapping value) on
                                            ' the overriding translation's runtime type; a missing
                                            ' property falls back to the parent copy.
                                            Dim lOverridingIHasLanguageAttributeProperty As PropertyInfo = lOverridingLanguageInstance.[GetType]().GetProperty(lProperty.Value.Name)

                                            If lOverridingIHasLanguageAttributeProperty IsNot Nothing Then

                                                Dim lOverridingAttributeValue As Object = lOverridingIHasLanguageAttributeProperty.GetValue(lOverridingLanguageInstance)

                                                If lOverridingAttributeValue IsNot Nothing AndAlso Not String.IsNullOrEmpty(lOverridingAttributeValue.ToString()) Then

                                                    lOverridingIHasLanguage = lOverridingEntity

                                                    OverridePropertyValueForLinkElements(lOverridingEntity, lGlossaryLanguage, lCurrentRootLocalizableLanguage, lProperty, lAttribute)
                                                Else
                                                    ' Copy whatever LocalizableEntity has
                                                    SetLanguageEntityPropertyValue(lCurrentRootLocalizableLanguage, lProperty, lLocalizablePropertyNameMapping, lGlossaryLanguage, aParentEntity)
                                                End If

                                            Else
                                                ' Copy whatever LocalizableEntity has
                                                SetLanguageEntityPropertyValue(lCurrentRootLocalizableLanguage, lProperty, lLocalizablePropertyNameMapping, lGlossaryLanguage, aParentEntity)

                                            End If

                                        Else
                                            ' Copy whatever LocalizableEntity has
                                            SetLanguageEntityPropertyValue(lCurrentRootLocalizableLanguage, lProperty, lLocalizablePropertyNameMapping, lGlossaryLanguage, aParentEntity)

                                        End If
                                    End If
                                End If

                            Else
                                ' Copy whatever LocalizableEntity has
                                SetLanguageEntityPropertyValue(lCurrentRootLocalizableLanguage, lProperty, lLocalizablePropertyNameMapping, lGlossaryLanguage, aParentEntity)
                            End If

                        Next

                        ' Added only after every mapped property has been set; candidates found by
                        ' Find above are never added.
                        aDbSet.Add(lCurrentRootLocalizableLanguage)
                    End If


                    ' Don't create localization instance if such exists in subject or not yet created in root context but exists in the Changes context
                End If


            Next

            ' Inside will be handled Primitive level cascade if overriding owerridingInstnce is IHasLanguageEntity
            If Not lOverridingIHasLanguage Is Nothing Then
                ' Languages the overriding entity has but the source list lacks get their own new
                ' translations here.
                TryOverrideRemainingTranslationsFromRelation(aLocalizableEntity, lParentLanguageViewValues, aLanguageEntityType, lOverridingIHasLanguage, aDbSet, lLocalizablePropertyNameMapping)
            End If

            ' Calls GetLanguageId again instead of using the cached mLanguageId, so this may
            ' query. Default values are copied only outside the default language and only when
            ' some source translation existed.
            If GetLanguageId() <> 1 AndAlso lParentLanguageViewValues.Count > 0 Then
                CopyDefaultLanguage(aParentEntity, aLocalizableEntity, lOverridingIHasLanguage, lLocalizablePropertyNameMapping)
            End If
        End Sub

        ''' <summary>
        ''' Copies into a new translation of the localizable entity the value the parent's translation
        ''' in the same language holds for the mapped property (properties matched by name).
        ''' </summary>
        Private Sub SetLanguageEntityPropertyValue(aLanguageInstance As ILanguageEntity, aProperty As KeyValuePair(Of PropertyInfo, PropertyInfo), aLocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo), aGlossaryLanguage As ILanguageEntity, aParentEntity As IHasLanguageEntity)
            Dim lSourceProperty As PropertyInfo = aGlossaryLanguage.GetType().GetProperty(aProperty.Value.Name)
            Dim lTargetProperty As PropertyInfo = aLanguageInstance.GetType().GetProperty(aProperty.Key.Name)
            ' A name that is absent on either runtime type leaves the target untouched instead of
            ' throwing.
            If lSourceProperty Is Nothing OrElse lTargetProperty Is Nothing Then Return
            lTargetProperty.SetValue(aLanguageInstance, lSourceProperty.GetValue(aGlossaryLanguage))
        End Sub

        ''' <summary>
        ''' Sets lProperty.Key on the new translation from the overriding entity's translation in
        ''' the same language, reading the property named by the attribute's PropertyName. Only
        ''' RndvIpIe fields displayed as HyperLink or ComponentList, whose mapped source is IEVALUE,
        ''' go first through LanguageCreatorRndvIpIe. A False result there falls back to the same
        ''' generic copy.
        ''' </summary>
        Private Sub OverridePropertyValueForLinkElements(ByVal lOverridingInstance As IHasLanguageEntity, ByVal lGlossaryLanguage As ILanguageEntity, ByVal lLanguageEntityInstance As ILanguageEntity, ByVal lProperty As KeyValuePair(Of PropertyInfo, PropertyInfo), ByVal lOverridingAttribute As CanBeOverridenAttribute)
            ' Pairs the target property with the attribute's source name, because the overriding
            ' translation is searched by that name, not by the target's name.
            Dim lPropertyForOverriding As New KeyValuePair(Of PropertyInfo, String)(lProperty.Key, lOverridingAttribute.PropertyName)

            If TypeOf lOverridingInstance Is RndvIpIe Then
                Dim lOverridingField As RndvIpIe = CType(lOverridingInstance, RndvIpIe)

                If lOverridingField.DSP_TP = DisplayType.HyperLink OrElse lOverridingField.DSP_TP = DisplayType.ComponentList Then

                    If lProperty.Value.Name = "IEVALUE" Then
                        If Not LanguageCreatorRndvIpIe.OverridePropertyValue(lGlossaryLanguage.LanguageId, lProperty, lOverridingField, lLanguageEntityInstance) Then
                            ' The LanguageCreatorRndvIpIe instance and AC provided attribute (Attribute always should exist)
                            ' Could not existing LinkedIe has to be ignored by language creator.  

                            ' Continue to not ignore or normal property override
                            OverridePropertyValue(lGlossaryLanguage.LanguageId, lPropertyForOverriding, lOverridingInstance, lLanguageEntityInstance)

                        End If
                    Else
                        OverridePropertyValue(lGlossaryLanguage.LanguageId, lPropertyForOverriding, lOverridingInstance, lLanguageEntityInstance)
                    End If

                Else
                    OverridePropertyValue(lGlossaryLanguage.LanguageId, lPropertyForOverriding, lOverridingInstance, lLanguageEntityInstance)
                End If
            Else

                OverridePropertyValue(lGlossaryLanguage.LanguageId, lPropertyForOverriding, lOverridingInstance, lLanguageEntityInstance)
            End If

        End Sub

        ''' <summary>
        ''' Decides whether translations may be copied. It returns False (copy allowed) for entities
        ''' that are not IAttributeEntity. It returns True when the root VALUE is empty or equals
        ''' the parent's or overridable parent's VALUE. It returns Null (no copy) otherwise,
        ''' including for attribute entities without a localizable value. Example: root "A" with
        ''' parent "A" gives True; root "B" with parent "A" and overridable parent "C" gives Null.
        ''' </summary>
        Private Function GetValuesAreEqualForAttributes(aLocalizableEntity As IHasLanguageEntity, aParentEntity As IHasLanguageEntity) As NullableBool
            If Not TypeOf aLocalizableEntity Is IAttributeEntity Then
                Return NullableBool.False
            End If

            Dim lReturnValue As NullableBool = NullableBool.Null

            Dim lRootPrimitive As IHasLocalizableValue = TryCast(aLocalizableEntity, IHasLocalizableValue)

            If lRootPrimitive Is Nothing Then
                Return lReturnValue
            End If


            Dim lParentPrimitive As IHasLocalizableValue = TryCast(aParentEntity, IHasLocalizableValue)

            Dim lOverridingInstance As IHasOverridableLanguageEntity = TryCast(aLocalizableEntity, IHasOverridableLanguageEntity)

            ' In CASE 1 and 2 taken translated entity and get its value  
            'if value exist and it's equal to current language instance value, 
            'then create translation for both languages (if they do not exists yet). 
            'When value exists and it's not equal to current language instance value then return Null


            'CASE 1 : when entity is overridden

            Dim lParentPrimitiveInstance As IHasLocalizableValue

            If lOverridingInstance IsNot Nothing AndAlso lOverridingInstance.OverridableParentView IsNot Nothing Then
                ' DirectCast requires the overridable parent to implement IHasLocalizableValue.
                lParentPrimitiveInstance = DirectCast(lOverridingInstance.OverridableParentView, IHasLocalizableValue)
            Else
                ' No overriding just parent language
                lParentPrimitiveInstance = lParentPrimitive
            End If

            ' A parent that is not IHasLocalizableValue blocks copying even when an overridable
            ' parent exists.
            If lParentPrimitive Is Nothing Then
                lReturnValue = NullableBool.Null

            Else
                If Not String.IsNullOrEmpty(lRootPrimitive.VALUE) Then
                    ' Either match is enough; only a non-empty root VALUE that differs from both
                    ' sources yields Null.
                    If ((Not String.Equals(lRootPrimitive.VALUE, lParentPrimitiveInstance.VALUE)) AndAlso (Not String.Equals(lRootPrimitive.VALUE, lParentPrimitive.VALUE))) Then
                        ' Values are different
                        Return NullableBool.Null
                    End If
                End If

                lReturnValue = NullableBool.True
            End If

            Return lReturnValue

        End Function


        ''' <summary>
        ''' Creates translations for languages the overriding entity has but lGlossaryLanguages
        ''' lacks, copying each value through the reverse of the mapping, from source name back to
        ''' target property. Example: parent translations in French only and overriding translations
        ''' in French and English produce one new English translation.
        ''' </summary>
        Private Sub TryOverrideRemainingTranslationsFromRelation(aLocalizableEntity As IHasLanguageEntity, lGlossaryLanguages As List(Of ILanguageEntity), aLanguageEntityType As Type, lOverridingInstanceWithLanguages As IHasLanguageEntity, aDbSet As DbSet, aLocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo))

            ' Loop Chapter ("ValueCD":"DE","PARENT_IT":1234) 

            ' Loop Paragraph 1 (Language : French)
            ' Loop Chapter ("ValueCD":"RO","PARENT_IT":1234) 

            ' Loop Paragraph 2 (Language : English)


            For Each lOverridingGlossaryLanguage As ILanguageEntity In lOverridingInstanceWithLanguages.LanguageView

                ' Languages already in the source list were handled by the main loop of
                ' CopyLanguageInstances.
                If lGlossaryLanguages.Any(Function(x) x.LanguageId = lOverridingGlossaryLanguage.LanguageId) Then
                    Continue For
                End If

                ' Does Not handle entities hwere translation exists (French For example)
                ' Will handle only entities where translation Not exists (English)  

                Dim lDestinationCurrentLanguageInstance As ILanguageEntity = GetLanguageInstance(aLocalizableEntity, lOverridingGlossaryLanguage, aLanguageEntityType)

                ' Single throws when the overriding type has no entry in
                ' LocalizableLanguageProperties.
                Dim lLocalizableProperties As List(Of PropertyInfo) = LanguageMetadataCache.LocalizableLanguageProperties.[Single](Function(x) x.Key = GetObjectType(lOverridingInstanceWithLanguages.[GetType]()).Name).Value

                Dim lDestinationLocalizablePropertyNameMapping = lLocalizableProperties.ToDictionary(Function(lLocalisableProperty) lLocalisableProperty, Function(lLocalisableProperty) lLocalisableProperty)

                For Each lProperty In lDestinationLocalizablePropertyNameMapping


                    ' Get the Value from x vs x_lanm or x_lann if available , on  Current locale it can be from Glossary Language

                    ' on Current locale it can be from Localizable Language 

                    Dim lCorrespondingPropertyList = aLocalizablePropertyNameMapping.Where(Function(y) y.Value.Name = lProperty.Key.Name).ToList()



                    ' Only a source name that maps to exactly one target is copied; zero or
                    ' several matches leave the target unset.
                    If lCorrespondingPropertyList.Count = 1 Then

                        Dim lCorrespondingProperty = lCorrespondingPropertyList.Single

                        ' E.g. OverrideIE Language instance by Era.ENEX or Era.GLOSSLANG Language instance if both not exists  
                        Dim lOverridingTranslatableValue As Object = lProperty.Value.GetValue(lOverridingGlossaryLanguage)

                        lCorrespondingProperty.Key.SetValue(lDestinationCurrentLanguageInstance, lOverridingTranslatableValue)


                    End If
                Next

                ' Add not yet existing currentLanguageInstance to the Changes context            

                ' Will find not saved yet IHasLanguageInstance in Context ChangesCollection


                Dim lDbSetTuples = lDestinationCurrentLanguageInstance.GetPrimaryKey()

                ' Unlike the Find in CopyLanguageInstances, only tracked entities are checked
                ' here, so a translation that exists only in the database is still added.
                If Not ContainsLocalDbSetPrimaryKey(aDbSet, lDbSetTuples) Then
                    aDbSet.Add(lDestinationCurrentLanguageInstance)
                End If

            Next

        End Sub

        ''' <summary>
        ''' Linear scan over every tracked entity of the set; each item must implement IEntity. Keys
        ''' are compared pairwise in order with PrimaryKeyComparer, so both lists must hold their
        ''' key parts in the same order.
        ''' </summary>
        Private Function ContainsLocalDbSetPrimaryKey(aDbSet As DbSet, aPrimaryKey As List(Of PrimaryKey)) As Boolean

            Dim lPrimaryKeyComparer As New PrimaryKeyComparer()

            For Each lItem As IEntity In aDbSet.Local
                Dim lPrimaryKey As List(Of PrimaryKey) = lItem.GetPrimaryKey()

                If aPrimaryKey.SequenceEqual(lPrimaryKey, lPrimaryKeyComparer) Then
                    Return True
                End If
            Next

            Return False

        End Function

        ''' <summary>
        ''' Returns a new translation that is not yet added to any set, keyed like
        ''' aLocalizableEntity in the given language; callers decide whether to add it.
        ''' </summary>
        Private Shared Function GetLanguageInstance(aLocalizableEntity As IHasLanguageEntity, aGlossaryLanguage As ILanguageEntity, aLanguageEntityType As Type) As ILanguageEntity

            Dim lLanguageEntity As ILanguageEntity = CType(Activator.CreateInstance(aLanguageEntityType), ILanguageEntity)

            MapPrimaryKeys(aLocalizableEntity, lLanguageEntity)
            lLanguageEntity.LanguageId = aGlossaryLanguage.LanguageId

            Return lLanguageEntity
        End Function
        ''' <summary>
        ''' People cascade. 
        ''' Copy overriding entity atributes to overridaple entity over defied relation.
        ''' Makes Inversion. Moves parent to child
        ''' </summary>
        ''' <param name="aLanguageId"></param>
        ''' <param name="aProperty"></param>
        ''' <param name="aSourceInstanceWithLanguages"></param>
        ''' <param name="aDestinationLanguageEntityInstance"></param>
        Private Shared Sub OverridePropertyValue(aLanguageId As Decimal, aProperty As KeyValuePair(Of PropertyInfo, String), aSourceInstanceWithLanguages As IHasLanguageEntity, aDestinationLanguageEntityInstance As ILanguageEntity)

            ' When the source has no translation in this language, the destination is left
            ' untouched.
            Dim lDestinationLocalizationValue As ILanguageEntity = aSourceInstanceWithLanguages.LanguageView.SingleOrDefault(Function(x) x.LanguageId = aLanguageId)

            If Not lDestinationLocalizationValue Is Nothing Then

                ' aProperty.Value is a property name here, looked up on the source translation's
                ' runtime type.
                Dim lDestinationLocalizablePropertyInfo As PropertyInfo = lDestinationLocalizationValue.[GetType]().GetProperty(aProperty.Value)
                aProperty.Key.SetValue(aDestinationLanguageEntityInstance, lDestinationLocalizablePropertyInfo.GetValue(lDestinationLocalizationValue))


            End If

        End Sub

        ''' <summary>
        ''' Default language copy. Children(aLocalizablePropertyNameMapping)
        ''' </summary>
        ''' <param name="aParentEntity"></param>
        ''' <param name="aLocalizableEntity"></param>
        ''' <param name="aOveridingEntity"></param>
        ''' <param name="aLocalizablePropertyNameMapping"></param>
        Private Shared Sub CopyDefaultLanguage(aParentEntity As IHasLanguageEntity, aLocalizableEntity As IHasLanguageEntity, aOveridingEntity As IHasLanguageEntity, aLocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo))
            ' Entities that opt out through UseConfigurationalLanguageData keep their own default
            ' values.
            If TypeOf aLocalizableEntity Is IUseConfigurationOnTranslation Then
                Dim lLocalizableEntity As IUseConfigurationOnTranslation = CType(aLocalizableEntity, IUseConfigurationOnTranslation)
                If Not lLocalizableEntity.UseConfigurationalLanguageData Then
                    Return
                End If
            End If

            Dim lParentType As Type = GetObjectType(aParentEntity.[GetType]())
            Dim lLocalizableType As Type = GetObjectType(aLocalizableEntity.[GetType]())

            ' Tries to set default language (aka Common) attributes and their value from parent.
            For Each lProperty In aLocalizablePropertyNameMapping


                ' Taken attribute from relation entity

                Dim lParentEntity = aParentEntity

                ' Keys in this method use "-" as separator, so they are stored apart from the
                ' "_"-keyed entries for the same type and property.
                Dim lParentMainEntityPropertyInfo As PropertyInfo = mLanguagePropertiesCache.GetOrAdd(lParentType.Name + "-" + lProperty.Value.Name & MainPropertySuffix, Function(str) lParentType.GetProperty(lProperty.Value.Name + MainPropertySuffix, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic))

                Dim lLocalizableMainEntityPropertyInfo As PropertyInfo = mLanguagePropertiesCache.GetOrAdd(lLocalizableType.Name + "-" + lProperty.Key.Name & MainPropertySuffix, Function(str) lLocalizableType.GetProperty(lProperty.Key.Name + MainPropertySuffix, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic))

                ' Single throws unless the type's metadata holds exactly one property with the
                ' target name.
                Dim lLocalizableProperty As PropertyInfo = LanguageMetadataCache.LocalizableProperties(lLocalizableType.Name).Single(Function(x) x.Name = lProperty.Key.Name)

                ' If attribute could be overriden
                Dim lOverrideAttribute As CanBeOverridenAttribute = lLocalizableProperty.GetCustomAttribute(Of CanBeOverridenAttribute)(True)


                ' An overriding entity with a non-empty default value for the attribute's property
                ' replaces the parent as source for this property only; other properties still
                ' read from aParentEntity.
                If lOverrideAttribute IsNot Nothing AndAlso Not aOveridingEntity Is Nothing Then
                    Dim lOverridingMainEntityPropertyInfo As PropertyInfo = mLanguagePropertiesCache.GetOrAdd(GetObjectType(aOveridingEntity.[GetType]()).Name + "-" + lOverrideAttribute.PropertyName & MainPropertySuffix, Function(str) GetObjectType(aOveridingEntity.[GetType]()).GetProperty(lOverrideAttribute.PropertyName + MainPropertySuffix, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic))

                    Dim aOverridingMainEntityPropertyValue As Object = lOverridingMainEntityPropertyInfo.GetValue(aOveridingEntity)

                    ' Overriding Exists 
                    If Not aOverridingMainEntityPropertyValue Is Nothing AndAlso Not String.IsNullOrEmpty(aOverridingMainEntityPropertyValue.ToString()) Then

                        lParentMainEntityPropertyInfo = lOverridingMainEntityPropertyInfo

                        lParentEntity = aOveridingEntity

                    End If

                End If

                ' lParentType is passed even when the source is the overriding entity; it is used
                ' only for the DSP_TITLE fallback.
                Dim lParentMainEntityPropertyValue As Object = GetPropertyMainValue(lParentMainEntityPropertyInfo, lParentEntity, lProperty, lParentType)

                ' Nothing keeps the current main value, but an empty string still overwrites it.
                If lParentMainEntityPropertyValue IsNot Nothing Then
                    lLocalizableMainEntityPropertyInfo.SetValue(aLocalizableEntity, lParentMainEntityPropertyValue)
                End If

            Next

        End Sub


        ''' <summary>
        ''' Reads the source default value. When the target property is DSP_TITLE, the source is an
        ''' RndvIp and its value is Nothing, it falls back to DESCRIPTION_MAIN. Example: a null
        ''' source value on an RndvIp whose DESCRIPTION_MAIN is "Pump" yields "Pump".
        ''' </summary>
        Private Shared Function GetPropertyMainValue(aParentMainProperty As PropertyInfo, aParentEntity As IHasLanguageEntity, aLocalizableProperty As KeyValuePair(Of PropertyInfo, PropertyInfo), aParentEntityType As Type) As Object

            Dim lParentMainEntityPropertyValue As Object = aParentMainProperty.GetValue(aParentEntity)

            Dim lDescriptionPropertyName As String = "DSP_TITLE"

            If lParentMainEntityPropertyValue Is Nothing AndAlso (TypeOf aParentEntity Is RndvIp) AndAlso aLocalizableProperty.Key.Name = lDescriptionPropertyName Then
                Dim lTranslatableProperty As String = "DESCRIPTION"

                ' The fallback lookup uses aParentEntityType, which must declare DESCRIPTION_MAIN
                ' for the GetValue below to succeed.
                Dim lDescriptionProperty As PropertyInfo = mLanguagePropertiesCache.GetOrAdd(aParentEntityType.Name + "-" + lTranslatableProperty & MainPropertySuffix, Function(str) aParentEntityType.GetProperty(lTranslatableProperty + MainPropertySuffix, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic))

                lParentMainEntityPropertyValue = lDescriptionProperty.GetValue(aParentEntity)

            End If

            Return lParentMainEntityPropertyValue

        End Function

        ''' <summary>
        ''' Check if value attribute of entity is localisable
        ''' </summary>
        ''' <param name="aRootEntity"></param>
        ''' <returns></returns>
        Private Shared Function IsValueLocalizable(aRootEntity As IHasLocalizableValue) As Boolean
            ' Only the first character counts, case-insensitively: a Format of "C20" or "l" is
            ' localizable, while "N2" or a blank Format is not.
            If Not String.IsNullOrWhiteSpace(aRootEntity.Format) Then
                Return Char.ToLower(aRootEntity.Format(0)).Equals("c"c) OrElse Char.ToLower(aRootEntity.Format(0)).Equals("l"c)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Shares mLanguageId with UpdateLanguageInstance, so whichever runs first fixes the
        ''' language id for this instance.
        ''' </summary>
        Public ReadOnly Property LanguageId As Decimal?
            Get
                If Not mLanguageId.HasValue Then

                    mLanguageId = GetLanguageId()
                End If

                Return mLanguageId
            End Get
        End Property

        ''' <summary>
        ''' Created on first use with this instance's connection and reused for later calls.
        ''' </summary>
        Private ReadOnly Property LanguageCreatorRndvIpIe As LanguageCreatorRndvIpIe
            Get
                If mLanguageCreatorRndvIpIe Is Nothing Then
                    mLanguageCreatorRndvIpIe = New LanguageCreatorRndvIpIe(RnDConnection)
                End If

                Return mLanguageCreatorRndvIpIe
            End Get
        End Property

    End Class
End Namespace
