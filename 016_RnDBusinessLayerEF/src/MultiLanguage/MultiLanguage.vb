' Keeps the translations of entities that hold one row per language. Incoming TranslationDTO
' values are written onto existing language rows, or onto new rows added to the session's context.
' Translations can also be removed, or read back as TranslationDTO lists. Language id 1 is the
' default language: writes skip it, and reads build it from the entity's own "_MAIN" properties.
' Property display names come from one shared file-based resource manager, looked up in the user's
' ApplicationCulture. Nothing here saves the context, so persisting the changes is left to the
' caller.
Imports System.Globalization
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.DataLocalization
Imports System.Data.Entity.Core.Objects
Imports RnD.Common.MetaData
Imports System.Reflection
Imports System.Resources
Imports System.Configuration

Namespace MultiLanguage
    Public Class MultiLanguage
        Inherits BusinessObject
        Implements RnD.BusinessLayer.Interfaces.MultiLanguage.IMultiLanguage

        ''' <summary>
        ''' Shared by every instance and created once by the shared constructor, so all sessions
        ''' read labels from the same resource files.
        ''' </summary>
        Private Shared mCurrentResources As ResourceManager

        Shared Sub New()
            ' Loads resource files with base name "Resource" from the folder in the "Resources"
            ' app setting, after expanding environment variables in it. If the setting is missing,
            ' ExpandEnvironmentVariables gets Nothing and throws. The type initializer then fails
            ' and every use of the class throws TypeInitializationException.
            mCurrentResources = ResourceManager.CreateFileBasedResourceManager("Resource", Environment.ExpandEnvironmentVariables(ConfigurationManager.AppSettings.Get("Resources")), Nothing)
        End Sub

        Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Call this method in _Save function of entities with translations
        ''' </summary>
        ''' <param name="aDTO">A configuration object with translations</param>
        Friend Sub UpdateTranslations(ByVal aDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IConfigurationalDTOWithTranslations) Implements RnD.BusinessLayer.Interfaces.MultiLanguage.IMultiLanguage.UpdateTranslations
            ' Passing Nothing makes the private overload load the entity from the DTO through the
            ' session.
            UpdateTranslations(aDTO, Nothing)
        End Sub

        Friend Sub UpdateTranslationsOfEntity(ByVal aDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IConfigurationalDTOWithTranslations, aEntity As IHasLanguageEntity) Implements RnD.BusinessLayer.Interfaces.MultiLanguage.IMultiLanguage.UpdateTranslationsOfEntity
            UpdateTranslations(aDTO, aEntity)
        End Sub

        ''' <summary>
        ''' When the DTO has no Translations list, nothing is touched, not even existing language
        ''' rows.
        ''' </summary>
        Private Sub UpdateTranslations(ByVal aDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IConfigurationalDTOWithTranslations, ByVal aEntity As IHasLanguageEntity)
            If Not aDTO.Translations Is Nothing Then
                Dim lEntity As IHasLanguageEntity = Nothing
                If aEntity Is Nothing Then
                    lEntity = aDTO.GetEntity(Of IHasLanguageEntity)(Me.Session)
                Else
                    lEntity = aEntity
                End If
                ' Because lEntity is typed IHasLanguageEntity, this resolves to the public
                ' overload that takes the entity and the translation list.
                UpdateTranslations(lEntity, aDTO.Translations)
            End If
        End Sub

        Friend Sub RemoveTranslations(ByVal aDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IConfigurationalDTOWithTranslations) Implements RnD.BusinessLayer.Interfaces.MultiLanguage.IMultiLanguage.RemoveTranslations
            If Not aDTO.Translations Is Nothing Then
                Dim lEntity As IHasLanguageEntity = Nothing
                lEntity = aDTO.GetEntity(Of IHasLanguageEntity)(Me.Session)
                UpdateTranslations(lEntity, New List(Of ITranslation))
                ' ToList takes a snapshot first, because removing rows from the context can change
                ' the LanguageView collection while it is being enumerated.
                For Each lLanguage In lEntity.LanguageView.ToList()
                    ' GetObjectType unwraps an Entity Framework proxy type to the mapped entity
                    ' type, so Set finds the right entity set.
                    Session.Context.Set(ObjectContext.GetObjectType(lLanguage.GetType)).Remove(lLanguage)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Each item must be a TranslationDTO, or the For Each cast throws. Each
        ''' LocalizedProperties key must name a public property of the language row, or GetProperty
        ''' returns Nothing and SetValue fails. Language 1 is skipped because default values live on
        ''' the parent's "_MAIN" properties. SingleOrDefault throws if two rows share a language id.
        ''' </summary>
        Friend Sub UpdateTranslations(ByVal aEntity As IHasLanguageEntity, ByVal aListTranslations As IEnumerable(Of ITranslation)) Implements RnD.BusinessLayer.Interfaces.MultiLanguage.IMultiLanguage.UpdateTranslations
            With aEntity
                Dim LanguageEntities = .LanguageView.ToList()
                For Each translation As TranslationDTO In aListTranslations
                    If translation.LanguageId <> 1D Then
                        Dim lLanguageInstance As ILanguageEntity = LanguageEntities.SingleOrDefault(Function(x) x.LanguageId = translation.LanguageId)
                        If Not lLanguageInstance Is Nothing Then
                            For Each lProperty In translation.LocalizedProperties
                                ' Blank or whitespace values are stored as Nothing only when an
                                ' existing row is updated; a newly created row gets the values
                                ' exactly as given.
                                If String.IsNullOrWhiteSpace(lProperty.Value) Then
                                    lProperty.Value = Nothing
                                End If
                                lLanguageInstance.GetType.GetProperty(lProperty.Key).SetValue(lLanguageInstance, lProperty.Value)
                            Next
                            RemoveDefaultValueIfNeeded(lLanguageInstance)
                            InsertAudit(lLanguageInstance, What.EntitiesTranslationsUpdated.GetDescription)
                        Else
                            ' The language row type is resolved from the parent's unproxied type,
                            ' so proxies and plain entities map to the same language type.
                            Dim LanguageType = LanguageCreator.GetLanguageType(ObjectContext.GetObjectType(.GetType), aEntity)

                            lLanguageInstance = Activator.CreateInstance(LanguageType.LanguageEntityType)
                            ' Copies the parent's primary key values onto the new row so that it
                            ' is tied to its parent.
                            RnD.Model.EF.MetaData.EntityMetaData.MapPrimaryKeys(aEntity, lLanguageInstance)
                            lLanguageInstance.LanguageId = translation.LanguageId

                            For Each lProperty In translation.LocalizedProperties
                                lLanguageInstance.GetType.GetProperty(lProperty.Key).SetValue(lLanguageInstance, lProperty.Value)
                            Next
                            RemoveDefaultValueIfNeeded(lLanguageInstance)
                            InsertAudit(lLanguageInstance, What.EntitiesTranslationsCreated.GetDescription)
                            ' The row is added only after its audit fields are set, so the added
                            ' entity already carries the "created" description.
                            Session.Context.Set(LanguageType.LanguageEntityType).Add(lLanguageInstance)
                        End If
                    End If

                Next
            End With
        End Sub

        Private Sub InsertAudit(ByRef item As ILanguageEntity, aWhat As String)
            ' Only language rows that implement IAuditable get audit data; other rows pass through
            ' unchanged.
            Dim lAuditableEntity = TryCast(item, RnD.Common.History.IAuditable)

            If Not lAuditableEntity Is Nothing Then
                lAuditableEntity.WHAT = aWhat
                lAuditableEntity.SetAuditWhatDescription(lAuditableEntity.WHAT, Session, Nothing, Nothing)
            End If
        End Sub

        Friend Function GetProperties(ByVal aDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IConfigurationalDTOWithTranslations) As List(Of CustomKeyValuePair(Of String, String)) Implements RnD.BusinessLayer.Interfaces.MultiLanguage.IMultiLanguage.GetProperties
            Dim lEntity = aDTO.GetEntity(Of IHasLanguageEntity)(Me.Session)
            Return GetProperties(lEntity.GetType())
        End Function

        Friend Function GetProperties(ByVal aEntityType As Type) As List(Of CustomKeyValuePair(Of String, String)) Implements RnD.BusinessLayer.Interfaces.MultiLanguage.IMultiLanguage.GetProperties
            Dim resultKvp As New List(Of CustomKeyValuePair(Of String, String))
            ' Single throws if no cache entry, or more than one, is keyed by the entity's simple
            ' class name. Entity types must therefore have unique names across namespaces.
            Dim translationProperties = LanguageMetadataCache.LocalizableLanguageProperties.Single(Function(x) x.Key = ObjectContext.GetObjectType(aEntityType).Name)
            Dim properties = translationProperties.Value
            For Each prop In properties
                ' Each pair maps the property name to its localized label, for example
                ' "Description" to the resource value under "Properties.Description".
                Dim propertyTranslation = GetPropertyTranslationFromResources(prop.Name.ToString())
                Dim pair As New CustomKeyValuePair(Of String, String)(prop.Name.ToString, propertyTranslation)
                resultKvp.Add(pair)
            Next
            Return resultKvp
        End Function

        Private Sub RemoveDefaultValueIfNeeded(aLanguageInstance As ILanguageEntity)
            ' Only applies when the parent entity has a localizable value.
            If TypeOf aLanguageInstance.ParentEntity Is IHasLocalizableValue Then
                Dim lParentEntity = DirectCast(aLanguageInstance.ParentEntity, IHasLocalizableValue)
                ' When the parent's Format begins with the NonLocalizableFixedLengthText
                ' description, the per-language Value is cleared, so such values are not kept per
                ' language. The row must then implement ILanguageEntityHasValue, or the DirectCast
                ' throws.
                If Not String.IsNullOrWhiteSpace(lParentEntity.Format) AndAlso lParentEntity.Format.StartsWith(Utilities.Format.NonLocalizableFixedLengthText.GetDescription) Then
                    DirectCast(aLanguageInstance, ILanguageEntityHasValue).Value = Nothing
                End If
            End If
        End Sub

        Private Function GetPropertyTranslationFromResources(propertyName As String) As String
            ' The culture is built outside the Try block, so a missing or unknown
            ' ApplicationCulture name throws to the caller instead of falling back.
            Dim applicationCultureString = Me.Session.User.Preferences.GetValue("ApplicationCulture")
            Dim applicationCulture = New CultureInfo(applicationCultureString)
            Dim PropertyTranslated = propertyName
            Try
                ' GetString returns Nothing for a missing key, so the raw property name is used.
                ' Any lookup exception, such as unreadable resource files, is swallowed and also
                ' leaves the raw name.
                PropertyTranslated = If(mCurrentResources.GetString("Properties." & propertyName, applicationCulture), propertyName)
            Catch ex As Exception

            End Try
            Return PropertyTranslated
        End Function

        Private Function GetPropertiesValuesForDefaultLanguage(ByVal aLocalizableProperties As List(Of PropertyInfo), ByVal aEntity As IHasLanguageEntity) As TranslationDTO
            Dim lResult = New TranslationDTO()
            lResult.LanguageId = 1D
            Dim lProperties As New List(Of CustomKeyValuePair(Of String, String))
            For Each prop In aLocalizableProperties
                ' For a localizable property "Description", this reads "Description_MAIN" from the
                ' parent, including non-public properties. If that property is missing, GetValue
                ' at the next line throws NullReferenceException.
                Dim lMainProperty = ObjectContext.GetObjectType(aEntity.GetType()).GetProperty(prop.Name & "_MAIN", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                Dim lValue = lMainProperty.GetValue(aEntity)
                ' A null default value becomes an empty string, whereas other languages keep
                ' Nothing (see GetTranslations).
                Dim lStringValue = If(lValue IsNot Nothing, lValue.ToString(), String.Empty)
                lProperties.Add(New CustomKeyValuePair(Of String, String)(prop.Name, lStringValue))
            Next
            lResult.LocalizedProperties = lProperties
            Return lResult
        End Function

        Friend Function GetTranslations(ByVal aDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IConfigurationalDTOWithTranslations) As List(Of TranslationDTO) Implements RnD.BusinessLayer.Interfaces.MultiLanguage.IMultiLanguage.GetTranslations
            Dim lEntity = aDTO.GetEntity(Of IHasLanguageEntity)(Me.Session)
            Return GetTranslations(lEntity)
        End Function

        ''' <summary>
        ''' Returns a one-item list holding only the language 1 entry built from the "_MAIN" values;
        ''' the language rows are not read.
        ''' </summary>
        Friend Function GetDefaultTranslations(ByVal aEntity As IHasLanguageEntity) As List(Of TranslationDTO) Implements RnD.BusinessLayer.Interfaces.MultiLanguage.IMultiLanguage.GetDefaultTranslations
            'to consider only default language properties
            Dim lResult As New List(Of TranslationDTO)
            Dim translationProperties = LanguageMetadataCache.LocalizableLanguageProperties.Single(Function(x) x.Key = ObjectContext.GetObjectType(aEntity.GetType()).Name)
            Dim translation = GetPropertiesValuesForDefaultLanguage(translationProperties.Value, aEntity)
            lResult.Add(translation)
            Return lResult
        End Function


        Friend Function GetTranslations(ByVal aEntity As IHasLanguageEntity) As List(Of TranslationDTO) Implements RnD.BusinessLayer.Interfaces.MultiLanguage.IMultiLanguage.GetTranslations
            Dim lResult As New List(Of TranslationDTO)
            ' The language 1 entry comes first, followed by one entry per language row in
            ' LanguageView order. Properties with no value on a row are returned as Nothing.
            Dim languages = aEntity.LanguageView.ToList()
            Dim translationProperties = LanguageMetadataCache.LocalizableLanguageProperties.Single(Function(x) x.Key = ObjectContext.GetObjectType(aEntity.GetType()).Name)
            Dim properties = translationProperties.Value
            Dim translation = GetPropertiesValuesForDefaultLanguage(properties, aEntity)
            lResult.Add(translation)
            For Each lang In languages
                Dim lDTO As New TranslationDTO
                lDTO.LanguageId = lang.LanguageId
                Dim propertiesList As New List(Of CustomKeyValuePair(Of String, String))
                For Each prop In properties
                    ' The PropertyInfo objects come from the metadata cache and are applied
                    ' directly to each language row, so the cached properties must belong to the
                    ' row's type.
                    Dim value = prop.GetValue(lang)
                    Dim lKvp As New CustomKeyValuePair(Of String, String)(prop.Name, If(value IsNot Nothing, value.ToString(), Nothing))
                    propertiesList.Add(lKvp)
                Next
                lDTO.LocalizedProperties = propertiesList
                lResult.Add(lDTO)
            Next
            Return lResult
        End Function

    End Class

End Namespace
