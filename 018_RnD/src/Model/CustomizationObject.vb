Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports System
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Linq
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods

Namespace Model

''' <summary>
''' Base for wrappers that pair a DTO with its stored entity of type TEntity. Shared members exist
''' once per closed generic type, so all wrappers of the same DTO/entity pair share both mapping
''' dictionaries.
''' </summary>
Public MustInherit Class CustomizationObject(Of TType As {Class, IBaseDTO}, TEntity As {Class, IEntity}) : Inherits BaseCustomisationObject(Of TType)

    Implements IInternalCustomizationObject


#Region " Constructor "

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Both Init calls are overridable and run from here. A derived override therefore executes
    ''' before the derived constructor body and cannot rely on fields that body sets. They run for
    ''' every instance, so they refill the shared dictionaries each time.
    ''' </summary>
    Public Sub New(ByVal aDTO As TType, ByVal api As API.IAPI)
        MyBase.New(aDTO, api)
        InitPropertyMapping()
        InitLocalizablePropertyMapping()
    End Sub

#End Region

#Region " Cache Management "

    ''' <summary>
    ''' Only the cached entity is dropped; the next Entity read looks it up again through the
    ''' factory session.
    ''' </summary>
    Friend Overrides Sub Clearentitycache()
        mEntity = Nothing
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' internal entity
    ''' </summary>
    ''' <remarks>needs to be overwritten by each cutomizationobject (need to change accessibility to Friend)</remarks>
    Friend Overridable ReadOnly Property Entity As TEntity
        Get
            ' A lookup that finds nothing leaves mEntity as Nothing, so every later read tries
            ' again.
            If mEntity Is Nothing Then
                mEntity = InternalDTO.TryGetEntity(Of TEntity)(InstanceAPI.BusinessObjectFactory.GenericFactorySession)
            End If
            Return mEntity
        End Get
    End Property

    ''' <summary>
    ''' PropertyMapping dictionary: key = cscustomerproperty, value = corresponding object property
    ''' </summary>
    ''' <example>mPropertyMappings("Formula") = Sub(ent, dto) DirectCast(ent, RndvFrProp).Formula = DirectCast(dto, FramePropertyHeaderDTO).Formula</example>
    Private Shared mPropertyMappings As Dictionary(Of String, Action(Of IEntity, IBaseDTO))

    ''' <summary>
    ''' LocalizablePropertyMapping dictionary: key = dto.LocalizedPropertiesname, value = entity.localizedpropertyname
    ''' </summary>
    ''' <example>mLocalizablePropertyMapping("Description") = RndvEt.LngDescription </example>
    Protected Shared mLocalizablePropertyMapping As Dictionary(Of String, String)


    ' internal entity (modelobject in instance cache)
    Private mEntity As TEntity = Nothing

    Private Property IEntity_Entity As IEntity Implements IInternalCustomizationObject.Entity
        Get
            Return Entity
        End Get
        Set(aValue As IEntity)
            ' Assigning Nothing clears the cache; any IEntity that is not a TEntity throws
            ' InvalidCastException.
            mEntity = DirectCast(aValue, TEntity)
        End Set
    End Property

#End Region

#Region " Methods "

    Public Overridable Sub InitPropertyMapping()
    End Sub

    ''' <summary>
    ''' Initialises the mLocalizablePropertyMapping dictionary
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub InitLocalizablePropertyMapping()
        ' empty implementation, can be overridden in derived classes 
    End Sub

    ''' <summary>
    ''' Returns Nothing both when no mappings were registered and when the name has no entry, so
    ''' callers must handle Nothing.
    ''' </summary>
    Public Function GetPropertyMapping(ByVal aPropertyName As String) As Action(Of IEntity, IBaseDTO) Implements IInternalCustomizationObject.GetPropertyMapping
        If CustomizationObject(Of TType, TEntity).mPropertyMappings Is Nothing Then
            Return Nothing
        End If

        If CustomizationObject(Of TType, TEntity).mPropertyMappings.ContainsKey(aPropertyName) Then
            Return CustomizationObject(Of TType, TEntity).mPropertyMappings(aPropertyName)
        End If
        Return Nothing
    End Function

    ' replaces the given property name with it's customization localizable name
    Protected Sub AdaptToCustomizationPropertyNames(ByRef aProperties As List(Of CustomKeyValuePair(Of String, String)))
        ' Renames keys in place from a mapping key to its mapped value. Keys with no entry or an
        ' empty value keep their name. Expects the derived class to have filled
        ' mLocalizablePropertyMapping.
        For Each lPair As CustomKeyValuePair(Of String, String) In aProperties
            ' see if there is a localizable property mapping for this prop
            Dim lLocalizablePropertyMapping As String = String.Empty
            mLocalizablePropertyMapping.TryGetValue(lPair.Key, lLocalizablePropertyMapping)
            If Not String.IsNullOrEmpty(lLocalizablePropertyMapping) Then
                lPair.Key = lLocalizablePropertyMapping
            End If
        Next
    End Sub

    ' replaces the given property name with it's entity localizable name
    Protected Sub AdaptToEntityPropertyNames(ByRef aProperties As List(Of CustomKeyValuePair(Of String, String)))
        ' Reverse lookup from a mapped value back to its key. SingleOrDefault throws
        ' InvalidOperationException if two keys share the same value, so mapped values must be
        ' unique. With no match the key is Nothing and the name stays.
        For Each nextProperty As CustomKeyValuePair(Of String, String) In aProperties
            ' see if there is a localizable property mapping for this prop
            Dim lLocalizablePropertyMapping As String = mLocalizablePropertyMapping.SingleOrDefault(Function(x) String.Equals(x.Value, nextProperty.Key)).Key
            If Not String.IsNullOrEmpty(lLocalizablePropertyMapping) Then
                nextProperty.Key = lLocalizablePropertyMapping
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a blank translation for one language: one pair per mapped value, each with an empty
    ''' string. For example, two mappings give two pairs, in the dictionary's enumeration order.
    ''' </summary>
    Friend Overridable Function GetTranslationInstance(aLanguageId As Integer) As ITranslation
        Dim lTranslation As New TranslationDTO With {.LanguageId = aLanguageId}

        lTranslation.LocalizedProperties = New List(Of CustomKeyValuePair(Of String, String))()

        For Each lNextLocalizablePropertyMapping As String In mLocalizablePropertyMapping.Values
            lTranslation.LocalizedProperties.Add(New CustomKeyValuePair(Of String, String)(lNextLocalizablePropertyMapping, String.Empty))
        Next

        Return lTranslation
    End Function

#End Region

End Class

End Namespace
