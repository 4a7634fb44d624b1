Imports System.Reflection

Namespace Attributes

    ''' <summary>
    ''' Marks a key column of an entity. Sequence orders the columns of a composite key
    ''' (EntityMetaData.GetPrimaryKeysNames, GetPrimaryKey).
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class EntityKeyAttribute
        Inherits Attribute

        Public Sub New(aSequence As Integer)
            Sequence = aSequence
        End Sub

        Public ReadOnly Property Sequence As Integer
    End Class

    ''' <summary>
    ''' The history (Hs) table an entity writes its history rows to.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class HistoryTableAttribute
        Inherits Attribute

        Public Sub New(aTableType As Type)
            TableType = aTableType
        End Sub

        Public ReadOnly Property TableType As Type

        ''' <summary>
        ''' Entity type to history table type, for every type of this assembly that carries the attribute.
        ''' </summary>
        Public Shared Function GetMapping() As Dictionary(Of Type, Type)
            Return GetModelTypes(Of HistoryTableAttribute)().ToDictionary(Function(x) x.Key, Function(x) x.Value.TableType)
        End Function
    End Class

    ''' <summary>
    ''' The history details (HsDetails) table that receives the extended audit rows of an entity.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class HistoryDetailsAttribute
        Inherits Attribute

        Public Sub New(aHistoryTableType As Type)
            HistoryTableType = aHistoryTableType
        End Sub

        Public ReadOnly Property HistoryTableType As Type
    End Class

    ''' <summary>
    ''' The entity whose history a child entity is recorded under.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class ParentEntityTypeAttribute
        Inherits Attribute

        Public Sub New(aParentType As Type)
            ParentType = aParentType
        End Sub

        Public ReadOnly Property ParentType As Type

        ''' <summary>
        ''' Entity type to parent entity type, for every type of this assembly that carries the attribute.
        ''' </summary>
        Public Shared Function GetMapping() As Dictionary(Of Type, Type)
            Return GetModelTypes(Of ParentEntityTypeAttribute)().ToDictionary(Function(x) x.Key, Function(x) x.Value.ParentType)
        End Function
    End Class

    ''' <summary>
    ''' A key of the parent entity (ParentKey) that the marked entity holds under another name (ChildKey).
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class HistoryKeyMappingAttribute
        Inherits Attribute

        Public Sub New(aParentType As Type, aParentKey As String, aChildKey As String)
            ParentType = aParentType
            ParentKey = aParentKey
            ChildKey = aChildKey
        End Sub

        Public ReadOnly Property ParentType As Type
        Public ReadOnly Property ParentKey As String
        Public ReadOnly Property ChildKey As String

        ''' <summary>
        ''' Entity type to its key mapping, for every type of this assembly that carries the attribute.
        ''' </summary>
        Public Shared Function GetMapping() As Dictionary(Of Type, HistoryKeyMappingAttribute)
            Return GetModelTypes(Of HistoryKeyMappingAttribute)().ToDictionary(Function(x) x.Key, Function(x) x.Value)
        End Function
    End Class

    ''' <summary>
    ''' The language entity type behind the LanguageView of a localizable entity (LanguageCreator.GetLanguageType).
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Class, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class LanguageEntityTypeAttribute
        Inherits Attribute

        Public Sub New(aLanguageEntityType As Type)
            LanguageEntityType = aLanguageEntityType
        End Sub

        Public ReadOnly Property LanguageEntityType As Type
    End Class

    ''' <summary>
    ''' A localizable property whose translations can be overridden by the property PropertyName of the
    ''' overriding entity (LanguageCreator).
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class CanBeOverridenAttribute
        Inherits Attribute

        Public Sub New(aPropertyName As String)
            PropertyName = aPropertyName
        End Sub

        Public ReadOnly Property PropertyName As String
    End Class

    ''' <summary>
    ''' Hides a member from the generated scripting surface.
    ''' </summary>
    <AttributeUsage(AttributeTargets.All, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class HideFromSexyCodeAttribute
        Inherits Attribute

        Public Sub New()
        End Sub

        Public Sub New(aReason As String)
            Reason = aReason
        End Sub

        Public ReadOnly Property Reason As String
    End Class

    ''' <summary>A property left out when an entity is serialized (ExtensionMethods).</summary>
    <AttributeUsage(AttributeTargets.All, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class IgnoreSerializationAttribute
        Inherits Attribute
    End Class

    ''' <summary>A property left out of the extended audit trail (ExtendedAuditTrail).</summary>
    <AttributeUsage(AttributeTargets.All, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class IgnoreTrackAttribute
        Inherits Attribute
    End Class

    ''' <summary>A property a task can filter on (TaskKeyConfiguration).</summary>
    <AttributeUsage(AttributeTargets.All, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class FilterableAttribute
        Inherits Attribute
    End Class

    ''' <summary>The navigation property that holds the access rights of an entity (EntityMetaData).</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class AccessRightObjectAttribute
        Inherits Attribute
    End Class

    ''' <summary>The navigation property to the configurational object of an operational entity (EntityMetaData).</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class ConfigurationalObjectAttribute
        Inherits Attribute
    End Class

    ''' <summary>The navigation property that holds the access rights of the configurational object.</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class ConfigurationalAccessRightObjectAttribute
        Inherits Attribute
    End Class

    ''' <summary>The navigation property that holds the child associations of an entity.</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class ChildAssociationsObjectAttribute
        Inherits Attribute
    End Class

    ''' <summary>A value aggregated from the entity's own history (TR_SEQ, EV_SEQ).</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class AggregateAttribute
        Inherits Attribute
    End Class

    ''' <summary>A property whose value follows another property (VariableName).</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class DependentVariableAttribute
        Inherits Attribute

        Public Sub New(aVariableName As String)
            VariableName = aVariableName
        End Sub

        Public ReadOnly Property VariableName As String
    End Class

    ''' <summary>A property that is not mapped.</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class IgnoreMapAttribute
        Inherits Attribute
    End Class

    ''' <summary>A property that is not updated; Id is the number given with it.</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class IgnoreUpdateAttribute
        Inherits Attribute

        Public Sub New(aId As Integer)
            Id = aId
        End Sub

        Public ReadOnly Property Id As Integer
    End Class

    ''' <summary>A property left out of selections.</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class IgnoreSelectionAttribute
        Inherits Attribute
    End Class

    ''' <summary>A property left out of filters.</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class IgnoreFilterAttribute
        Inherits Attribute
    End Class

    ''' <summary>A property mapped onto the entity set Target.</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class MapAttribute
        Inherits Attribute

        Public Sub New(aTarget As String)
            Target = aTarget
        End Sub

        Public ReadOnly Property Target As String
        Public Property AutoRefresh As Boolean = True
    End Class

    ''' <summary>The column expression a property is read from.</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class ColumnNameAttribute
        Inherits Attribute

        Public Sub New(aName As String, aIsExpression As Boolean)
            Name = aName
            IsExpression = aIsExpression
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property IsExpression As Boolean
    End Class

    ''' <summary>A navigation property (Value tells whether it is one).</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class NavigationPropertyAttribute
        Inherits Attribute

        Public Sub New(aValue As Boolean)
            Value = aValue
        End Sub

        Public ReadOnly Property Value As Boolean
    End Class

    ''' <summary>A property whose changes are not tracked.</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class IgnoreChangesAttribute
        Inherits Attribute
    End Class

    ''' <summary>The database function (FunctionName) a property is converted with.</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class CustomFuncAttribute
        Inherits Attribute

        Public Sub New(aFunctionName As String)
            FunctionName = aFunctionName
        End Sub

        Public ReadOnly Property FunctionName As String
    End Class

    ''' <summary>An attribute value whose original data is kept after an edit.</summary>
    <AttributeUsage(AttributeTargets.All, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class KeepOriginalDataAfterEditAttribute
        Inherits Attribute
    End Class

    ''' <summary>A language property whose changes create history (Value).</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class CreateHistoryAttribute
        Inherits Attribute

        Public Sub New(aValue As Boolean)
            Value = aValue
        End Sub

        Public ReadOnly Property Value As Boolean
    End Class

    ''' <summary>The navigation property to the parent a history row is recorded under.</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class HistoryParentAttribute
        Inherits Attribute
    End Class

    ''' <summary>A localizable property (Value tells whether it is one).</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class LanguageAttribute
        Inherits Attribute

        Public Sub New(aValue As Boolean)
            Value = aValue
        End Sub

        Public ReadOnly Property Value As Boolean
    End Class

    ''' <summary>A localizable property.</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class LocalizePropertyAttribute
        Inherits Attribute
    End Class

    ''' <summary>The localizable property (PropertyName) a property maps to.</summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public NotInheritable Class LocalizablePropertyMappingAttribute
        Inherits Attribute

        Public Sub New(aPropertyName As String)
            PropertyName = aPropertyName
        End Sub

        Public ReadOnly Property PropertyName As String
    End Class

    Friend Module AttributeScan

        ''' <summary>
        ''' Every type of this assembly that carries the attribute T, with that attribute.
        ''' </summary>
        Friend Function GetModelTypes(Of T As Attribute)() As IEnumerable(Of KeyValuePair(Of Type, T))
            Return From lType In GetType(AttributeScan).Assembly.GetTypes()
                   Let lAttribute = lType.GetCustomAttribute(Of T)(False)
                   Where lAttribute IsNot Nothing
                   Select New KeyValuePair(Of Type, T)(lType, lAttribute)
        End Function

    End Module

End Namespace
