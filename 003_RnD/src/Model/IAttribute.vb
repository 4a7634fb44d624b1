Imports RnD.Common
Imports RnD.Model.BaseTypes


''' <summary>
''' The attribute  definition and the attribute 
''' </summary>
Namespace Model
''' <summary>
''' Every member is read-only except Value, so through this interface a custom function can change
''' an attribute's value but not its definition, parent, ordering or validity dates. Ids, versions
''' and sequences are Decimal? and may be Nothing, while Context and ParentNode are plain Decimal
''' and always hold a number. IsActive, LogHistory and IsProtected use the enum types rather than
''' Boolean, so an unset state can be told apart from false.
''' </summary>
Public Interface IAttribute
    Inherits ICustomizationObjectWithParent, ICustomizationObjectWithTranslations, ISynchronizable

#Region "Master Data"
    ''' <summary>
    ''' The id of the direct parent of the attribute
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ParentId As Decimal?
    ''' <summary>
    ''' The version of the direct parent of the attribute
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ParentVersion As Decimal?

    ''' <summary>
    ''' The number of the secondary attribute's parent e.g. the component number
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property SecondaryParentId As Decimal?
    ''' <summary>
    ''' The version number of the secondary attribute's parent e.g. the component version
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property SecondaryParentVersion As Decimal?
    ''' <summary>
    ''' The id of the attribute
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ID As Decimal?
    ''' <summary>
    ''' The version of the attribute
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property AttributeVersion As Decimal?
    ''' <summary>
    ''' The sequence of the attribute
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property Sequence As Decimal?
    ''' <summary>
    ''' Indicates if the legacy ordering with the secondary parent is used.
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property SecondaryParentSequence As Decimal?

#End Region

#Region "Definition"
    ''' <summary>
    ''' The status of the attribute
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property Status As Decimal?

    ''' <summary>
    ''' The status description of the attribute
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property StatusDescription As String
    ''' <summary>
    ''' The status Style1 of the attribute
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property StatusStyle1 As String

    ''' <summary>
    ''' The default value of the attribute -> set for single values
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property DefaultValue As String

    ''' <summary>
    ''' The lifecycle description of the attribute
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property LifeCycleDescription As String
    ''' <summary>
    ''' The context of the attribute
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property Context As Decimal
    ''' <summary>
    ''' ContextKey1 of the attribute
    ''' </summary>
    ReadOnly Property ContextKey1 As String

    ''' <summary>
    ''' ContextKey2 of the attribute
    ''' </summary>
    ReadOnly Property ContextKey2 As String

    ''' <summary>
    ''' ContextKey3 of the attribute
    ''' </summary>
    ReadOnly Property ContextKey3 As String

    ''' <summary>
    ''' ContextKey4 of the attribute
    ''' </summary>
    ReadOnly Property ContextKey4 As String

    ''' <summary>
    ''' ContextKey5 of the attribute
    ''' </summary>
    ReadOnly Property ContextKey5 As String
    ''' <summary>
    ''' The lifecycle of the attribute
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property LifeCycle As Decimal?
    ''' <summary>
    ''' The lifecycle version of the attribute
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property LifeCycleVersion As Decimal?
    ''' <summary>
    ''' The description of the attribute
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property Description As String
    ''' <summary>
    ''' The short description of the attribute
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ShortDescription As String

    ''' <summary>
    ''' Indicates if the attribute is protected
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property IsProtected As Enums.ThreeState
    ''' <summary>
    ''' Indicates if the attribute inherits attributes
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property InheritAttributes As Enums.ThreeState

    ''' <summary>
    ''' Indicates if the attribute is active
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property IsActive As Enums.NullableBool

    ''' <summary>
    ''' Indicates if the attribute value can be modified
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property AllowModify As Enums.AllowModify

    ''' <summary>
    ''' The date the attribute is available for use
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property EffectiveFrom As DateTimeOffset?

    ''' <summary>
    ''' The date the attribute is not available for use
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property EffectiveTill As DateTimeOffset?
    ''' <summary>
    ''' Indicates if the history of the attribute needs to be logged
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property LogHistory As Enums.NullableBool
#End Region

#Region "Values"
    ''' <summary>
    ''' A collection of the attribute values
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ValueList As IReadOnlyCollection(Of Object)

    ''' <summary>
    ''' The number of the parent
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ParentNode As Decimal
    ''' <summary>
    ''' The value or values of the attribute, the values will be separated by \r\n
    ''' </summary>
    ''' <returns></returns>
    Property Value As String

    ''' <summary>
    ''' Read-only next to the settable Value, so code that must change the stored value has to go
    ''' through Value.
    ''' </summary>
    ReadOnly Property RawValue As String
#End Region

End Interface

End Namespace
