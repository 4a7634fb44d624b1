' Gives shared reflection helpers over the Entity Framework model behind RnDConnection. It builds
' entity keys, creates access-right entities from configurational templates, invokes and looks up
' methods late-bound, fills in default sort keys from DTO attributes, and maps object type ids to
' entity types. Most paths start from an entity instance or type, resolve its EntityMetaData, and
' then use that metadata's key list, navigation properties and property maps to read or copy
' values. Two shared caches fill on first access and are reused afterwards: the context metadata
' and the object type mapping.
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.MetaData
Imports RnD.Model.EF
Imports RnD.Model.EF.MetaData
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Core
Imports RnD.BusinessLayer.Interfaces.MetaData
Imports RnD.Common.Transformations
Imports RnD.Common.Attributes
Imports RnD.Common.TypeConvertors
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.ExtensionMethods

Namespace Common

    ''' <summary>
    ''' Reflection helper
    ''' </summary>
    Public Class ReflectionHelper
#Region "Global Constants"
        ''' <summary>
        ''' Backing field for the context metadata; once built it is reused for every later call in
        ''' the AppDomain.
        ''' </summary>
        Private Shared _RnDMetaData As TypeMetaData
        Public Shared ReadOnly Property RnDMetaData() As TypeMetaData
            Get
                ' The metadata is built on first access, so the reflection cost is paid only once.
                If _RnDMetaData Is Nothing Then
                    _RnDMetaData = New TypeMetaData(GetType(RnDConnection))
                End If
                Return _RnDMetaData
            End Get
        End Property
#End Region

#Region "Public Shared (Module) Function"

#Region "Reflection on Model"

        ''' <summary>
        ''' Get the context's entity set metadata based on the entity type.
        ''' </summary>
        Public Shared Function GetDbSet(aContext As RnDConnection, aType As Type) As Object
            ' Looks up the context metadata by the type's simple Name and returns the stored
            ' entry, or Nothing when the context metadata has no entry under that name.
            Return If(RnDMetaData.PropertyDictionary.ContainsKey(aType.Name), RnDMetaData.PropertyDictionary(aType.Name), Nothing)
        End Function

        Public Shared Function GetHistoryDbSet(aContext As RnDConnection, aType As Type) As Object
            Dim lEmd = GetEntityMetaData(aType)
            ' Returns Nothing when the entity has no operational history type, or when the context
            ' metadata has no entry for that history type's name.
            Return If(lEmd.OperationalHistoryType IsNot Nothing AndAlso RnDMetaData.PropertyDictionary.ContainsKey(lEmd.OperationalHistoryType.Name), RnDMetaData.PropertyDictionary(lEmd.OperationalHistoryType.Name), Nothing)
        End Function

        ''' <summary>
        ''' Builds an EF EntityKey from the entity's own values. The set name is "RnDConnection."
        ''' plus the metadata name, and the pairs follow the order of the metadata Keys. For
        ''' example, an entity named Item with key Id = 5 gives "RnDConnection.Item" with (Id, 5).
        ''' </summary>
        Public Shared Function GetEntityKey(aTarget As Object) As System.Data.Entity.Core.EntityKey
            Dim lEmd = GetEntityMetaData(aTarget)
            If lEmd IsNot Nothing Then
                Dim lKeyPairs As New List(Of KeyValuePair(Of String, Object))
                For Each lPM In lEmd.Keys
                    lKeyPairs.Add(New KeyValuePair(Of String, Object)(lPM.PropertyName, lPM.GetValue(aTarget)))
                Next
                Return New EntityKey("RnDConnection." & lEmd.Name, lKeyPairs)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Uses the same container prefix as GetEntityKey, but the key names and values come from
        ''' the caller and are copied without checking them against the metadata keys.
        ''' </summary>
        Public Shared Function CreateEntityKey(aEnityType As Type, ParamArray aProperties() As KeyValuePair(Of String, Object)) As System.Data.Entity.Core.EntityKey
            Dim lEmd = EntityMetaData.GetMetadata(aEnityType)
            If lEmd IsNot Nothing Then
                Dim lKeyPairs As New List(Of KeyValuePair(Of String, Object))
                For Each lKey In aProperties
                    lKeyPairs.Add(New KeyValuePair(Of String, Object)(lKey.Key, lKey.Value))
                Next
                Return New EntityKey("RnDConnection." & lEmd.Name, lKeyPairs)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Create access right entities from the configurational template of this entity
        ''' </summary>
        ''' <param name="aEntity">operational entity</param>
        ''' <returns>new access right entities</returns>
        ''' <remarks>creates only access rights where UP or US is greater than zero</remarks>
        Public Shared Function GetAcEntitiesFromTemplate(aEntity As Object) As List(Of Object)
            Dim lAccessRights As New List(Of Object)
            ' Metadata is first taken from the base type, because an EF change-tracking proxy
            ' derives from the entity class.
            Dim lEmd = EntityMetaData.GetMetadata(aEntity.GetType.BaseType)
            If lEmd.ConfigurationalNavProperty Is Nothing Then ' This is in case of Obtimizer data
                ' ObjectContext.GetObjectType turns a proxy type into its entity type and returns
                ' a non-proxy type unchanged, so this covers instances whose base type has no
                ' configurational navigation.
                lEmd = EntityMetaData.GetMetadata(ObjectContext.GetObjectType(aEntity.GetType))
            End If

            Dim lTemplateEntity = lEmd.ConfigurationalNavProperty.GetValue(aEntity)
            ' An entity without a configurational template gets an empty list, not Nothing.
            If lTemplateEntity Is Nothing Then Return lAccessRights
            Dim lAttributeTemplates = TryCast(lEmd.ConfigurationalAccesRightsProperty.GetValue(lTemplateEntity), IEnumerable)
            If lAttributeTemplates IsNot Nothing Then

                For Each I In lAttributeTemplates
                    Dim lTypeMD = lEmd.ConfigurationalAcTypeMD
                    ' UP and US are read through the access-right type metadata and converted with
                    ' the invariant culture. Convert.ToDecimal turns Nothing into 0, so a missing
                    ' value counts as zero.
                    Dim lUp = Convert.ToDecimal(lTypeMD.PropertyDictionary("UP").GetValue(I), Globalization.CultureInfo.InvariantCulture)
                    Dim lUs = Convert.ToDecimal(lTypeMD.PropertyDictionary("US").GetValue(I), Globalization.CultureInfo.InvariantCulture)

                    ' A template entry produces a right when either value is positive. For
                    ' example, UP = 0 and US = 1 creates one right, while UP = 0 and US = 0 is
                    ' skipped.
                    If lUp > 0 OrElse lUs > 0 Then
                        Dim lNew = Activator.CreateInstance(lEmd.AccessRightPropertyType)
                        lAccessRights.Add(lNew)
                        'Convert configurational data to operational
                        For Each lPropertyMap In lEmd.MaplistConf
                            lPropertyMap.Map(I, lNew)
                        Next
                        'Convert operational data to on entity
                        For Each lPropertyMap In lEmd.MaplistOp
                            lPropertyMap.Map(aEntity, lNew)
                        Next
                    End If
                Next
            End If
            Return lAccessRights
        End Function


        ''' <summary>
        ''' Get list of access right entities of this entity
        ''' </summary>
        ''' <param name="aEntity">operational entity</param>
        ''' <returns>access right entities</returns>
        Public Shared Function GetAcEntities(aEntity As Object) As List(Of Object)
            Dim lAccessRights As New List(Of Object)
            ' Resolves metadata from the runtime type of aEntity, whereas GetAttributeEntities
            ' uses the base type. A collection that is Nothing, or not IEnumerable, yields an
            ' empty list.
            Dim lAttributes = TryCast(GetEntityMetaData(aEntity).AccessRightProperty.GetValue(aEntity), IEnumerable)
            If lAttributes IsNot Nothing Then
                lAccessRights.AddRange(lAttributes.Cast(Of Object))
            End If
            Return lAccessRights
        End Function

        Public Shared Function GetAttributeEntities(aEntity As Object) As List(Of Object)
            Dim lAccessRights As New List(Of Object)
            ' Metadata comes from aEntity's base type, so this expects a proxy-derived instance,
            ' as in GetAcEntitiesFromTemplate.
            Dim lAttributes = TryCast(EntityMetaData.GetMetadata(aEntity.GetType.BaseType).AccessRightProperty.GetValue(aEntity), IEnumerable)
            If lAttributes IsNot Nothing Then
                lAccessRights.AddRange(lAttributes.Cast(Of Object))
            End If
            Return lAccessRights
        End Function

        ''' <summary>
        ''' Creates one access-right instance and fills only the values mapped from the operational
        ''' entity. The new object is returned without being added to any collection.
        ''' </summary>
        Public Shared Function GetNewAc(aEntity As Object) As Object
            Dim lEntityMetaData = EntityMetaData.GetMetadata(aEntity.GetType.BaseType)
            Dim lNew = Activator.CreateInstance(lEntityMetaData.AccessRightPropertyType)
            'Convert operational data to on entity
            For Each lPropertyMap In lEntityMetaData.MaplistOp
                lPropertyMap.Map(aEntity, lNew)
            Next
            Return lNew
        End Function


        Public Shared Function GetObjectAuthorization(aEntity As Object) As ObjectAuthorization
            Return Nothing
        End Function

        ''' <summary>
        ''' Get entity metadata
        ''' </summary>
        ''' <param name="aEntity">Entity</param>
        ''' <returns>entity metadata</returns>
        Public Shared Function GetEntityMetaData(aEntity As Object) As EntityMetaData
            ' Uses the runtime type of the instance; the other overloads take a type name or a
            ' Type.
            Return EntityMetaData.GetMetadata(aEntity.GetType)
        End Function

        ''' <summary>
        ''' Get entity metadata
        ''' </summary>
        ''' <param name="aEntityTypeName">Entity type name</param>
        ''' <returns>entity metadata</returns>
        Public Shared Function GetEntityMetaData(aEntityTypeName As String) As EntityMetaData
            Return EntityMetaData.GetMetadata(aEntityTypeName)
        End Function

        ''' <summary>
        ''' Get entity metadata
        ''' </summary>
        ''' <param name="aType">Entit Type</param>
        ''' <returns>entity metadata</returns>
        Public Shared Function GetEntityMetaData(aType As Type) As EntityMetaData
            Return EntityMetaData.GetMetadata(aType)

        End Function

        Public Shared Function GetDtoMetaData(aEntity As Object) As TypeMetaData
            Return DTOMetaData.GetDtoMetaData(aEntity)
        End Function

        Public Shared Function GetDtoMetaDataByType(aType As Type) As TypeMetaData
            Return DTOMetaData.GetDtoMetaDataByType(aType)
        End Function

#End Region


#Region "Invoke Method"

        ''' <summary>
        ''' Parameter types come from the runtime types of args, so GetMethod finds only an overload
        ''' whose parameter types match those types exactly. A Nothing argument fails at GetType,
        ''' and when no method matches, GetMethod returns Nothing and the Invoke call throws.
        ''' </summary>
        Public Shared Function InvokeMethod(instance As Object, methodName As String, ParamArray args() As Object) As Object
            Dim paramList As New List(Of Type)

            For Each param As Object In args
                paramList.Add(param.[GetType]())
            Next

            Return instance.[GetType]().GetMethod(methodName, BindingFlags.[Static] Or BindingFlags.Public Or BindingFlags.Instance, Nothing, paramList.ToArray(), Nothing).Invoke(instance, args)
        End Function


        Public Shared Function InvokeMethod(aType As Type, methodName As String, ParamArray args() As Object) As Object
            Dim paramList As New List(Of Type)

            For Each param As Object In args
                paramList.Add(param.[GetType]())
            Next

            ' The method is invoked with a Nothing target, so only static methods can succeed
            ' here.
            Return aType.GetMethod(methodName, BindingFlags.[Static] Or BindingFlags.Public Or BindingFlags.Instance, Nothing, paramList.ToArray(), Nothing).Invoke(Nothing, args)
        End Function


        Public Shared Function InvokeMethod(aMI As MethodInfo, ParamArray args() As Object) As Object
            ' Invokes with a Nothing target, so aMI must be a static method.
            Return aMI.Invoke(Nothing, args)
        End Function

#End Region

#Region "Get method metadatas"


        ''' <param name="aType">Type, that methods should be searched for</param>
        Public Shared Function GetMethods(aType As Type, methodName As String, ParamArray args() As Object) As List(Of MethodInfo)

            ' Filters by exact, case-sensitive name only, so every public static or instance
            ' overload with that name is returned.
            Dim lMIs = aType.GetMethods(BindingFlags.[Static] Or BindingFlags.Public Or BindingFlags.Instance).Where(Function(i) i.Name = methodName).ToList


            Return lMIs
        End Function


        ''' <summary>
        ''' Get mehod metadata
        ''' </summary>
        ''' <param name="aType">Type, that methods should be searched for</param>
        ''' <param name="aMethodNames">array of method names</param>
        Public Shared Function GetMethodMetaDatas(aType As Type, aMethodNames As String()) As List(Of RnD.BusinessLayer.EF.MetaData.MethodMetaData)
            Dim lResult As New List(Of RnD.BusinessLayer.EF.MetaData.MethodMetaData)
            ' Keeps public static and instance methods whose name is one of aMethodNames; each
            ' overload becomes its own MethodMetaData.
            Dim lMIs = aType.GetMethods(BindingFlags.[Static] Or BindingFlags.Public Or BindingFlags.Instance).Where(Function(i) i.Name.In(aMethodNames)).ToList
            For Each lMI In lMIs
                Dim lMMD As New RnD.BusinessLayer.EF.MetaData.MethodMetaData(lMI)
                lResult.Add(lMMD)
            Next
            Return lResult
        End Function

#End Region

#End Region

#Region "Object Type Mapping"

        ''' <summary>
        ''' Appends the DTO's KeyForOrderAttribute properties to an order-by string, ordered by
        ''' attribute index. CheckForDefault and Index get whether aOrderBy is blank, so the chosen
        ''' properties and their positions can differ between the two cases.
        ''' </summary>
        Public Shared Function GetOrderByFromKeyForOrderAttributes(aDtoType As Type, Optional aOrderBy As String = Nothing) As String
            Dim lKeys As New Dictionary(Of Int32, String)
            Dim lIsOrderByNullOrWhitespace = String.IsNullOrWhiteSpace(aOrderBy)
            For Each lProp In aDtoType.GetProperties
                Dim lAttr = TryCast(lProp.GetCustomAttributes(GetType(KeyForOrderAttribute), False).SingleOrDefault, KeyForOrderAttribute)
                If lAttr IsNot Nothing AndAlso lAttr.CheckForDefault(lIsOrderByNullOrWhitespace) Then
                    ' Dictionary.Add throws ArgumentException if two selected properties report
                    ' the same index.
                    lKeys.Add(lAttr.Index(lIsOrderByNullOrWhitespace), lProp.Name)
                End If
            Next
            ' With no qualifying properties the input is returned unchanged, including Nothing or
            ' whitespace.
            If lKeys.Count < 1 Then Return aOrderBy

            Dim lExistingKeys = New String() {}
            If Not lIsOrderByNullOrWhitespace Then
                ' Each comma-separated entry is trimmed and cut at its first space to drop the
                ' direction, so " Id" (as in "Name, Id") matches "Id".
                lExistingKeys = aOrderBy.Split(","c).Select(Function(lEntry) lEntry.Trim()).ToArray()
                For lPom = 0 To lExistingKeys.Count() - 1
                    Dim lPosition = lExistingKeys(lPom).IndexOf(" "c)
                    If lPosition > 0 Then
                        lExistingKeys(lPom) = lExistingKeys(lPom).Substring(0, lPosition)
                    End If
                Next
            End If
            ' Drops keys already named in aOrderBy (case-sensitive) and sorts the rest by index.
            ' For example, keys {1: Id, 2: Code} with "Name, Id desc" leave only Code.
            Dim lOrderKeys = (From lKey In lKeys Where Not lExistingKeys.Select(Function(lInitOrder) lInitOrder).Contains(lKey.Value) Order By lKey.Key Select lKey.Value).ToList


            ' The fold puts a comma before every key, giving ",Code" for the example above, or
            ' ",Id,Code" when aOrderBy is blank.
            Dim lResult = lOrderKeys.Aggregate("", Function(current, lOrderKey) current & "," & lOrderKey)
            If lIsOrderByNullOrWhitespace Then
                ' With a blank input, the leading comma is removed, so keys {1: Id, 2: Code} give
                ' "Id,Code".
                lResult = lResult.Substring(1)
            Else
                ' The original text keeps its directions, so the example becomes "Name, Id
                ' desc,Code". If every key was already present, aOrderBy comes back unchanged.
                lResult = aOrderBy & lResult
            End If
            Return lResult
        End Function

        ''' <summary>
        ''' Get integration mapping for entity types
        ''' </summary>
        Private Shared mObjectTypeMapping As Dictionary(Of Integer, CustomValuePair)

        ''' <summary>
        ''' Scans the exported IEntity types of the model assembly. Types with exactly one directly
        ''' declared ObjectTypeAttribute are mapped from the attribute Id to the object type name
        ''' and the entity's primary key names. Types with zero or several such attributes are
        ''' skipped, and a repeated Id makes Add throw.
        ''' </summary>
        Public Shared Function GetObjectTypeMapping() As Dictionary(Of Integer, CustomValuePair)
            If mObjectTypeMapping Is Nothing Then
                ' 101 is only the starting capacity; the dictionary grows as needed.
                Dim lData As New Dictionary(Of Integer, CustomValuePair)(101)
                Dim lType = GetType(Global.RnD.Common.IEntity)
                Dim lBaseAttributeType = GetType(Global.RnD.Model.EF.Attributes.ObjectTypeAttribute)
                For Each lItem In Assembly.GetAssembly(GetType(RnDConnection)).ExportedTypes.Where(Function(x) lType.IsAssignableFrom(x))
                    Dim lAttributes = Global.System.Attribute.GetCustomAttributes(lItem, lBaseAttributeType, False)
                    Dim lCnt = lAttributes.Count
                    If lCnt.Equals(1) Then
                        Dim lAttribute As Global.RnD.Model.EF.Attributes.ObjectTypeAttribute = CType(lAttributes(0), Global.RnD.Model.EF.Attributes.ObjectTypeAttribute)
                        lData.Add(lAttribute.Id, New CustomValuePair(lAttribute.ObjectType.ToString, EntityMetaData.GetPrimaryKeysNames(lItem)))
                    End If
                Next
                ' The cache is assigned only after the scan finishes, so a scan that throws leaves
                ' it Nothing and the next call scans again.
                mObjectTypeMapping = lData

            End If
            Return mObjectTypeMapping
        End Function

#End Region

    End Class

End Namespace
