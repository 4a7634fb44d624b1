' Builds the metadata that tells a client which entities, and which of their properties, can be
' used to filter each kind of list. Each subclass supplies its entity list through
' GetSupportedEntities, and LoadConfiguration turns that list into a TaskKeyConfigurationDTO. For
' entities of kind Main, reflection picks public properties whose type is in allowedTypes and that
' carry FilterableAttribute; each picked property gets a type name, a mapped display name and a
' localizable flag. Entities of any other kind get an empty property list. LoadFullConfiguration
' then calls an overridable hook so a subclass can add more to the finished result.
Imports PostSharp.Patterns.Diagnostics
Imports PostSharp.Patterns.Threading
Imports RnD.Customizations.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports System.Reflection
Imports RnD.Common
Imports System.Transactions
Imports RnD.Common.Attributes
Imports RnD.FormulaEvaluator.NCalc
Imports RnD.MultiTimezone.NodaTime
Imports RnD.Security
Imports RnD.Extensions
Imports RnD.Model.EF
Imports RnD.Model.EF.Attributes
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.Interfaces.Calculator
Imports EntityState = System.Data.Entity.EntityState
Imports System.Runtime.CompilerServices
Imports System.Data.SqlClient
Imports RnD.Messages.Interfaces
Imports RnD.Services.Common.EF
Imports RnD.BusinessLayer.Interfaces.Parser
Imports RnD.FormulaEvaluator.Interfaces
Imports RnD.SubstitutionSyntax.Interfaces
Imports RnD.SubstitutionSyntax.Interfaces.Constants
Imports RnD.Security.EF
Imports RnD.Common.Exceptions.Translations
Imports RnD.BusinessLayer.Interfaces.ManualLogon
Imports RnD.BusinessLayer.Interfaces.Model.Interval
Imports RnD.BusinessLayer.EF.Task.converters
Imports RnD.Common.Modification
Imports RnD.Common.Exceptions.Common
Imports RnD.Common.ValueGetting
Imports RnD.BusinessLayer.Interfaces.RndClassWrapper
Imports RnD.BusinessLayer.Interfaces.LimsPreprocessor

Namespace Task
''' <summary>
''' Holds the shared reflection and mapping logic; a subclass only decides which entity types appear
''' and what kind each one is.
''' </summary>
Public MustInherit Class TaskKeyConfiguration
    Private _PropertyMapper As ITaskKeyPropertyDisplayValueMapper
    Private _Translator As ITaskKeyConfigurationTranslator
    Private _LocalizablePropertyGetter As ILocalizablePropertyGetter
    ''' <summary>
    ''' Types are matched exactly, so each Nullable variant is listed beside its plain type; a
    ''' property of any other type, such as Integer or DateTime, is never offered for filtering.
    ''' Subclasses can add to this set because it is Protected.
    ''' </summary>
    Protected allowedTypes As HashSet(Of Type) = New HashSet(Of Type) From {
        GetType(Decimal), GetType(Decimal?), GetType(String), GetType(RnD.Common.Enums.NullableBool), GetType(Boolean), GetType(DateTimeOffset), GetType(DateTimeOffset?), GetType(Boolean?), GetType(Double?), GetType(Double), GetType(PriceBehaviour)
    }

    ''' <summary>
    ''' Properties with these exact, case-sensitive names are reported as String whatever their
    ''' declared type is. They must still pass the allowedTypes and FilterableAttribute checks to
    ''' appear at all.
    ''' </summary>
    Private PropertiesWithFalseType As New List(Of String) From {
        "CREATED_BY", "ASSIGNED_BY", "PLANNED_EXECUTOR", "WHO", "EXECUTOR", "SS", "STYPE", "CHILD_SP_VALUE"
    }

    Public ReadOnly Property PropertyMapper As ITaskKeyPropertyDisplayValueMapper
        Get
            Return _PropertyMapper
        End Get
    End Property
    Public ReadOnly Property Translator As ITaskKeyConfigurationTranslator
        Get
            Return _Translator
        End Get
    End Property
    Public ReadOnly Property LocalizablePropertyGetter As ILocalizablePropertyGetter
        Get
            Return _LocalizablePropertyGetter
        End Get
    End Property

    ''' <summary>
    ''' The collaborators are stored without null checks. Each one is dereferenced during loading,
    ''' so a missing one fails when LoadConfiguration runs, not here.
    ''' </summary>
    Public Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
        _PropertyMapper = aPropertyMapper
        _Translator = aTranslator
        _LocalizablePropertyGetter = aLocalizablePropertyGetter
    End Sub

    ''' <summary>
    ''' Called again on every LoadConfiguration, so display names are re-translated each time. The
    ''' order of the returned array is the order of SupportedEntities.
    ''' </summary>
    Protected MustOverride Function GetSupportedEntities() As FilterableObjectDTO()


    ''' <summary>
    ''' Relies on SupportedEntities being a usable list after the DTO is constructed, since entries
    ''' are added to it directly. EntityName is the type's simple CLR name, and EntityType is the
    ''' enum member name, for example "Attribute".
    ''' </summary>
    Public Function LoadConfiguration() As TaskKeyConfigurationDTO
        Dim entities As FilterableObjectDTO() = GetSupportedEntities()
        Dim lTaskKeyConfigurationDTO As New TaskKeyConfigurationDTO()
        Dim lSupportedFields As New List(Of EntityFilterMetadataDTO)
        For Each lFilterableObjectDTO As FilterableObjectDTO In entities
            Dim lEntityFilterMetadataDTO As New EntityFilterMetadataDTO() With {
                .EntityDisplayName = lFilterableObjectDTO.DisplayName,
                .EntityName = lFilterableObjectDTO.Type.Name,
                .EntityType = lFilterableObjectDTO.EntityType.ToString()
            }

            ' Only Main entities are reflected. Attribute, InfoField and Location entries get an
            ' empty list rather than Nothing, so consumers can enumerate Properties without a null
            ' check.
            If lFilterableObjectDTO.EntityType = TaskKeyEntityType.Main Then
                lEntityFilterMetadataDTO.Properties = GetPropertiesForEntity(lFilterableObjectDTO.Type)
            Else
                lEntityFilterMetadataDTO.Properties = New List(Of EntityPropertyDTO)
            End If

            lTaskKeyConfigurationDTO.SupportedEntities.Add(lEntityFilterMetadataDTO)
        Next

        Return lTaskKeyConfigurationDTO
    End Function

    ''' <summary>
    ''' The base configuration is built first, so the hook receives fully populated
    ''' SupportedEntities it can inspect or extend.
    ''' </summary>
    Public Function LoadFullConfiguration() As TaskKeyConfigurationDTO
        Dim lTaskKeyConfigurationDTO = LoadConfiguration()
        AddAdditionalProperties(lTaskKeyConfigurationDTO)
        Return lTaskKeyConfigurationDTO
    End Function

    ''' <summary>
    ''' Does nothing by default. Overriding it is the only extension point that runs after the
    ''' entity metadata is built.
    ''' </summary>
    Protected Overridable Sub AddAdditionalProperties(lTaskKeyConfigurationDTO As TaskKeyConfigurationDTO)

    End Sub

    Private Function GetPropertiesForEntity(lEntityType As Type) As List(Of EntityPropertyDTO)
        ' Fetched once per entity. The Localizable flag for each property is then a membership
        ' test of its PropertyInfo in this collection.
        Dim localizableProperties = LocalizablePropertyGetter.GetLocalizableProperties(lEntityType)
        Dim lList As New List(Of EntityPropertyDTO)
        For Each lProperty In GetAllowedProperties(lEntityType)
            lList.Add(New EntityPropertyDTO() With {
                .PropertyName = lProperty.Name,
                .PropertyType = GetPropertyTypeName(lProperty.Name, lProperty.PropertyType),
                .PropertyDisplayName = PropertyMapper.Map(lProperty.Name),
                .Localizable = localizableProperties.Contains(lProperty)
            })
        Next
        Return lList
    End Function

    ''' <summary>
    ''' GetProperties returns public properties, inherited ones included. A property is kept only
    ''' when its getter is public, its declared type is in allowedTypes, and it has at least one
    ''' FilterableAttribute.
    ''' </summary>
    Private Function GetAllowedProperties(lEntityTpye As Type) As IEnumerable(Of PropertyInfo)
        Return lEntityTpye.GetProperties().Where(Function(x) x.GetMethod.IsPublic And allowedTypes.Contains(x.PropertyType) _
                                                                 And x.GetCustomAttributes(Of FilterableAttribute)().Any())
    End Function


    ''' <summary>
    ''' Gives the type name a client sees. "EXECUTOR" gives "String" whatever its real type is. A
    ''' Decimal? property gives "Decimal" because the Nullable wrapper is unwrapped to its argument.
    ''' A PriceBehaviour property gives "PriceBehaviour". The name override is checked before the
    ''' unwrapping.
    ''' </summary>
    Private Function GetPropertyTypeName(lPropertyName As String, lPropertyType As Type) As String
        If PropertiesWithFalseType.Contains(lPropertyName) Then
            Return GetType(String).Name
        ElseIf lPropertyType.IsGenericType AndAlso lPropertyType.FullName.StartsWith("System.Nullable`1") Then
            Return lPropertyType.GetGenericArguments()(0).Name
        End If
        Return lPropertyType.Name
    End Function

    ''' <summary>
    ''' Carries one entity registration from a subclass to LoadConfiguration: the reflected type,
    ''' its already-translated display name, and its kind.
    ''' </summary>
    Protected Class FilterableObjectDTO
        Public Property Type As Type
        Public Property DisplayName As String
        Public Property EntityType As TaskKeyEntityType
    End Class


    ''' <summary>
    ''' The display name argument is a key passed through the Translator, so the stored DisplayName
    ''' is the translated text. The kind defaults to Main, which means the type's properties will be
    ''' reflected.
    ''' </summary>
    Protected Function GetFilterable(aType As Type, aDisplayName As String, Optional aEntityType As TaskKeyEntityType = TaskKeyEntityType.Main) As FilterableObjectDTO
        Return New FilterableObjectDTO() With {
            .Type = aType,
            .DisplayName = Translator.GetObjectDisplayName(aDisplayName),
            .EntityType = aEntityType
        }
    End Function

    ''' <summary>
    ''' Only Main changes behaviour in this class; the other members only label entities that are
    ''' listed without properties.
    ''' </summary>
    Public Enum TaskKeyEntityType
        Location
        Attribute
        InfoField
        Main
    End Enum
End Class

''' <summary>
''' The sample record is the only reflected entity here; attributes, info fields and locations are
''' listed by name only.
''' </summary>
Public Class SampleListConfiguration
    Inherits TaskKeyConfiguration

    Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
        MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
    End Sub

    ''' <summary>
    ''' Location is registered with kind Location, so RndvScLo contributes no properties, unlike the
    ''' location in MaterialListConfiguration.
    ''' </summary>
    Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
        Return {
            GetFilterable(GetType(SampleSequenceRecord), "Sample"),
            GetFilterable(GetType(RndvScAu), "Attribute", TaskKeyEntityType.Attribute),
            GetFilterable(GetType(RndvScIi), "InfoField", TaskKeyEntityType.InfoField),
            GetFilterable(GetType(RndvScLo), "Location", TaskKeyEntityType.Location)
        }
    End Function
End Class

Public Class ChartListConfiguration
    Inherits TaskKeyConfiguration

    Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
        MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
    End Sub

    ''' <summary>
    ''' Registers one reflected chart entity plus a chart attribute entity without properties.
    ''' </summary>
    Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
        Return {GetFilterable(GetType(RndvCh), "Chart"), GetFilterable(GetType(RndvChAu), "Attribute", TaskKeyEntityType.Attribute)}
    End Function
End Class


Public Class EquipmentListConfiguration
    Inherits TaskKeyConfiguration

    Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
        MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
    End Sub

    ''' <summary>
    ''' Registers one reflected equipment entity plus an equipment attribute entity without
    ''' properties.
    ''' </summary>
    Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
        Return {GetFilterable(GetType(RndvEq), "Equipment"), GetFilterable(GetType(RndvEqAu), "Attribute", TaskKeyEntityType.Attribute)}
    End Function
End Class


Public Class DocumentListConfiguration
    Inherits TaskKeyConfiguration

    Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
        MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
    End Sub

    ''' <summary>
    ''' Registers one reflected document entity plus a document attribute entity without properties.
    ''' </summary>
    Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
        Return {GetFilterable(GetType(RndvDc), "Document"), GetFilterable(GetType(RndvDcAu), "Attribute", TaskKeyEntityType.Attribute)}
    End Function
End Class

Public Class FrameListConfiguration
    Inherits TaskKeyConfiguration

    Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
        MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
    End Sub

    ''' <summary>
    ''' Registers one reflected frame entity plus a frame attribute entity without properties.
    ''' </summary>
    Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
        Return {GetFilterable(GetType(RndvFr), "Frame"), GetFilterable(GetType(RndvFrAu), "Attribute", TaskKeyEntityType.Attribute)}
    End Function
End Class

Public Class InfoProfileListConfiguration
    Inherits TaskKeyConfiguration

    Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
        MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
    End Sub

    ''' <summary>
    ''' Registers one reflected info profile entity plus an info profile attribute entity without
    ''' properties.
    ''' </summary>
    Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
        Return {GetFilterable(GetType(RndvIp), "InfoProfile"), GetFilterable(GetType(RndvIpAu), "Attribute", TaskKeyEntityType.Attribute)}
    End Function
End Class


Public Class MaterialListConfiguration
    Inherits TaskKeyConfiguration

    Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
        MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
    End Sub

    Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
        ' RndvLo is passed explicitly as Main, so its filterable properties are reflected and
        ' listed after the material's properties.
        Return {GetFilterable(GetType(RndvMaterial), "Material"), GetFilterable(GetType(RndvMaterialAu), "Attribute", TaskKeyEntityType.Attribute), GetFilterable(GetType(RndvLo), "Location", TaskKeyEntityType.Main)}
    End Function
End Class

Public Class MethodListConfiguration
    Inherits TaskKeyConfiguration

    Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
        MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
    End Sub

    Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
        ' Two Main entities, method and sample, are both reflected, so both property sets are
        ' offered. The two attribute entries are told apart only by their display-name keys, since
        ' both have kind Attribute.
        Return {GetFilterable(GetType(RndvScMe), "Method"),
                GetFilterable(GetType(SampleSequenceRecord), "Sample"),
                GetFilterable(GetType(RndvScAu), "SampleAttribute", TaskKeyEntityType.Attribute),
                GetFilterable(GetType(RndvScMeAu), "MethodAttribute", TaskKeyEntityType.Attribute)}
    End Function
End Class

Public Class RequestCreationListEntities
    Inherits TaskKeyConfiguration

    Sub New(aPropertyMapper As ITaskKeyPropertyDisplayValueMapper, aTranslator As ITaskKeyConfigurationTranslator, aLocalizablePropertyGetter As ILocalizablePropertyGetter)
        MyBase.New(aPropertyMapper, aTranslator, aLocalizablePropertyGetter)
    End Sub

    ''' <summary>
    ''' The request template is reflected. Its attribute and location entries use their own kinds
    ''' and so carry empty property lists.
    ''' </summary>
    Protected Overrides Function GetSupportedEntities() As FilterableObjectDTO()
        Return {GetFilterable(GetType(RequestTemplateRecord), "RequestType"),
                GetFilterable(GetType(RndvRtAu), "Attribute", TaskKeyEntityType.Attribute),
                GetFilterable(GetType(RndvRtLo), "Location", TaskKeyEntityType.Location)}
    End Function
End Class

End Namespace
