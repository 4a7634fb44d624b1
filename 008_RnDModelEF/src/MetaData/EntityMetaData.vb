' Builds and caches reflection metadata for entity types: primary keys in sequence order, the
' access-right collection property, the history and "Au" attribute types, the configurational
' navigation property, and property maps between access-right types. Instances come only through
' the shared GetMetadata overloads, whose factory runs Load once per stored type; Load calls
' GetMetadata for each related type, so those types are cached as well. MapPrimaryKeys uses the
' cached property lists to copy key values from one entity to another.
Imports RnD.Model.EF.Attributes
Imports RnD.Common
Imports RnD.Common.Extensions
Imports System.Linq.Expressions
Imports RnD.Common.Enums
Imports RnD.Common.MetaData
Imports RnD.Model.EF.ExtensionMethods
Imports System.Collections.Concurrent
Imports System.Reflection

Namespace MetaData
    Public Class EntityMetaData

        Inherits TypeMetaData
        Public ObjectType As RnD.Common.Enums.ObjectType
        Public AccessRightMetadata As TypeMetaData
        Public AttributeMetadata As TypeMetaData
        Public OperationalType As Type

        Public AccessRightPropertyType As Type
        Public AccessRightProperty As PropertyMetaData
        Public AttributeType As Type
        Public OperationalHistoryType As Type

        Public OperationalHistoryMD As TypeMetaData

        Public AccessRightAddMethod As System.Reflection.MethodInfo
        Public AccessRightRemoveMethod As System.Reflection.MethodInfo


        Public ConfigurationalTypeMD As TypeMetaData
        Public ConfigurationalAcTypeMD As TypeMetaData
        Public ConfigurationalAcType As Type
        Public ConfigurationalNavProperty As PropertyMetaData
        Public ConfigurationalAccesRightsProperty As PropertyMetaData

        Public AccessRightTypeKeys As New List(Of PropertyMetaData)

        Public MaplistConf As New List(Of PropertyMap)
        Public MaplistOp As New List(Of PropertyMap)


        ''' <summary>
        ''' One stored metadata instance per entity type. Under concurrent first access,
        ''' ConcurrentDictionary.GetOrAdd may run the factory more than once, but only one result is
        ''' kept.
        ''' </summary>
        Private Shared ReadOnly mMetaDatas As New ConcurrentDictionary(Of Type, EntityMetaData)

        ''' <summary>
        ''' Caches the name lookup, including a Nothing result, so a name with no matching type is
        ''' not scanned again. The key keeps the caller's casing, so "Order" and "order" are cached
        ''' separately even though both match the same type.
        ''' </summary>
        Private Shared ReadOnly mEntityTypeData As New ConcurrentDictionary(Of String, Type)

        Private mKeys As List(Of PropertyMetaData)
        ''' <summary>
        ''' Computed on first read and then reused. The check-and-assign is not locked.
        ''' </summary>
        Public ReadOnly Property Keys As List(Of PropertyMetaData)
            Get
                If mKeys Is Nothing Then
                    mKeys = GetPrimaryKeys()
                End If
                Return mKeys
            End Get
        End Property
        Public Sub New(EntityType As Type)
            MyBase.New(EntityType)
        End Sub

        ''' <summary>
        ''' Each key name is first renamed through any HistoryKeyMappingAttribute on the source type
        ''' whose ChildKey matches. The target property with that name then receives the key's
        ''' value. For example, ChildKey "HistId" with ParentKey "Id" writes the source's HistId
        ''' value into the target's Id. Keys with no same-named target property are skipped. The
        ''' rename is applied to the key object itself.
        ''' </summary>
        Public Shared Sub MapPrimaryKeys(aInstanceWithPrimaryKeys As IEntity, aOtherInstance As IEntity)
            Dim keys = aInstanceWithPrimaryKeys.GetPrimaryKey()
            Dim metadata = GetMetadata(aOtherInstance.GetType()).Properties
            For Each key In keys
                Dim historyKeys = aInstanceWithPrimaryKeys.GetType.GetCustomAttributes(Of HistoryKeyMappingAttribute)(True).Where(Function(x) x.ChildKey = key.Name).ToList
                If historyKeys.Any Then
                    Dim mapping As HistoryKeyMappingAttribute = historyKeys.Where(Function(x) x.ChildKey = key.Name).FirstOrDefault
                    If mapping IsNot Nothing Then
                        key.Name = mapping.ParentKey
                    End If
                End If
                Dim prop = metadata.SingleOrDefault(Function(x) x.PropertyName = key.Name)

                If prop IsNot Nothing Then
                    prop.SetValue(aOtherInstance, key.Value)
                End If
            Next
        End Sub

        Public Shared Function GetMetadata(aType As Type) As EntityMetaData
            Return mMetaDatas.GetOrAdd(aType, EntityMetadataFactory(aType))
        End Function

        Public Shared Function GetPrimaryKeysNames(aType As Type) As List(Of String)
            Dim metadata = GetMetadata(aType).Keys
            Return metadata.Select(Function(x) x.PropertyName).ToList()
        End Function

        ''' <summary>
        ''' The lookup is case-insensitive over every type in the assembly that defines
        ''' RnDConnection. SingleOrDefault throws if two types there differ only by case.
        ''' </summary>
        Public Shared Function GetMetadata(aTypeName As String) As EntityMetaData
            Dim type As Type = mEntityTypeData.GetOrAdd(aTypeName, Function() (System.Reflection.Assembly.GetAssembly(GetType(RnDConnection)).GetTypes().Where(Function(i) i.Name.ToLower = aTypeName.ToLower)).SingleOrDefault())
            If type Is Nothing Then
                Return Nothing
            End If

            Return mMetaDatas.GetOrAdd(type, EntityMetadataFactory(type))
        End Function

        ''' <summary>
        ''' Matches the attribute by exact type, so subclasses of EntityKeyAttribute are ignored.
        ''' Sorting is by Sequence: A with Sequence 2 and B with Sequence 1 give [B, A].
        ''' </summary>
        Private Function GetPrimaryKeys() As List(Of PropertyMetaData)
            Dim PropData = Properties.Where(Function(i) i.Attributes.FirstOrDefault(Function(j) j.GetType = GetType(EntityKeyAttribute)) IsNot Nothing).ToList
            Return PropData.OrderBy(Function(x) x.Attributes.OfType(Of EntityKeyAttribute).Single().Sequence).ToList()
        End Function

        ''' <summary>
        ''' The returned delegate ignores its Type argument and builds from the captured aType.
        ''' </summary>
        Private Shared Function EntityMetadataFactory(aType As Type) As Func(Of Type, EntityMetaData)

            Return Function()
                       Dim result As New EntityMetaData(aType)
                       result.Load()

                       Return result
                   End Function
        End Function

        ''' <summary>
        ''' Run only by the factory, before the instance is stored in the cache. Every field below
        ''' stays Nothing when its attribute or related type is absent.
        ''' </summary>
        Public Sub Load()
            OperationalType = Type
            AccessRightProperty = Properties.FirstOrDefault(Function(i) i.Attributes.FirstOrDefault(Function(j) j.GetType = GetType(AccessRightObjectAttribute)) IsNot Nothing)


            Dim objTypeAttribute = Type.GetCustomAttribute(GetType(ObjectTypeAttribute), True)
            If objTypeAttribute IsNot Nothing Then
                ObjectType = DirectCast(objTypeAttribute, ObjectTypeAttribute).ObjectType ' l'attribute ObjectTypeAttribute è opzionale
            End If

            If AccessRightProperty IsNot Nothing Then
                AccessRightPropertyType = AccessRightProperty.GenericType
                AccessRightMetadata = GetMetadata(AccessRightPropertyType)
                ' If the collection type overloads Add or Remove, the first method returned by
                ' GetMethods with that name is used.
                AccessRightAddMethod = (AccessRightProperty.Type.GetMethods().FirstOrDefault(Function(i) i.Name = "Add"))
                AccessRightRemoveMethod = (AccessRightProperty.Type.GetMethods().FirstOrDefault(Function(i) i.Name = "Remove"))
                AccessRightTypeKeys = GetMetadata(AccessRightPropertyType).Keys

            End If

            ' The history table is resolved by name, so it must be a type in the RnDConnection
            ' assembly. Otherwise OperationalHistoryMD stays Nothing.
            Dim OpHistoryAttr = OperationalType.GetCustomAttributes().OfType(Of HistoryTableAttribute)().FirstOrDefault()

            If OpHistoryAttr IsNot Nothing Then
                OperationalHistoryMD = GetMetadata(OpHistoryAttr.TableType.Name)
                If OperationalHistoryMD IsNot Nothing Then
                    OperationalHistoryType = OperationalHistoryMD.Type
                End If
            End If

            ' The attribute type is found by naming convention: an entity "Order" looks for a type
            ' named "OrderAu", compared ignoring case.
            AttributeMetadata = GetMetadata(OperationalType.Name & "Au")
            If AttributeMetadata IsNot Nothing Then
                AttributeType = AttributeMetadata.Type
            End If

            ConfigurationalNavProperty = Properties.FirstOrDefault(Function(i) i.Attributes.FirstOrDefault(Function(j) j.GetType = GetType(ConfigurationalObjectAttribute)) IsNot Nothing)

            ' BuildMap runs only here. Without a configurational navigation property, both map
            ' lists stay empty. This branch expects the configurational type to have a property
            ' marked AccessRightObjectAttribute, because its GenericType is read directly.
            If ConfigurationalNavProperty IsNot Nothing Then
                ConfigurationalTypeMD = GetMetadata(ConfigurationalNavProperty.Type)
                ConfigurationalAccesRightsProperty = ConfigurationalTypeMD.Properties.FirstOrDefault(Function(i) i.Attributes.FirstOrDefault(Function(j) j.GetType = GetType(AccessRightObjectAttribute)) IsNot Nothing)
                ConfigurationalAcType = ConfigurationalAccesRightsProperty.GenericType
                ConfigurationalAcTypeMD = GetMetadata(ConfigurationalAcType)
                BuildMap()
            End If
        End Sub


        ''' <summary>
        ''' Clears both lists first, so repeated calls rebuild the maps instead of appending to
        ''' them. Both lists stay empty when there is no access-right property.
        ''' </summary>
        Public Sub BuildMap()
            MaplistOp.Clear()
            MaplistConf.Clear()

            If AccessRightMetadata IsNot Nothing Then
                ' MaplistConf pairs each property that exists by name in both access-right types,
                ' with the configurational property first. For example, if the operational
                ' access-right type has UserId and Level and the configurational one has UserId
                ' and Level, both names are mapped.
                Dim Properties = AccessRightMetadata.Properties.Where(Function(i) ConfigurationalAcTypeMD.Properties.Where(Function(item) item.PropertyName = i.PropertyName).FirstOrDefault IsNot Nothing).ToList
                For Each Prop In Properties
                    Dim PropConfigurational = ConfigurationalAcTypeMD.Properties.Where(Function(i) i.PropertyName = Prop.PropertyName).FirstOrDefault
                    MaplistConf.Add(New PropertyMap(PropConfigurational, Prop))
                Next
                ' MaplistOp covers access-right keys that the configurational access-right type
                ' lacks, pairing each with this entity's own key of the same name. For example,
                ' key OrderId pairs with the entity's OrderId key. If the entity has no key of
                ' that name, the pair holds Nothing.
                For Each Prop In AccessRightTypeKeys.Where(Function(i) ConfigurationalAcTypeMD.Properties.Where(Function(item) item.PropertyName = i.PropertyName).FirstOrDefault Is Nothing)
                    Dim propkey = Keys.Where(Function(i) i.PropertyName = Prop.PropertyName).FirstOrDefault
                    MaplistOp.Add(New PropertyMap(propkey, Prop))
                Next
            End If

        End Sub

    End Class
End Namespace
