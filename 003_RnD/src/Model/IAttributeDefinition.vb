Imports RnD.Common
Imports RnD.Model.Interfaces

''' <summary>
''' The master data for the attribute assignments, the 'plan' for the attribute
''' </summary>
Namespace Model
''' <summary>
''' Unlike IAttribute, several definition members are settable here, such as DefaultValue,
''' Description, IsProtected, InheritAttributes, the effective dates and LogHistory. ID,
''' AttributeVersion, ShortDescription, IsSingleValued, CommentRequired and the value list stay
''' read-only.
''' </summary>
Public Interface IAttributeDefinition
    Inherits ICustomizationObjectWithLifeCycle, IStandardCustomizationObject

#Region "Definition"

    ''' <summary>
    ''' ID of the attribute
    ''' </summary>
    ReadOnly Property ID As Decimal?
    ''' <summary>
    ''' Version of the attribute
    ''' </summary>
    ReadOnly Property AttributeVersion As Decimal?

    ''' <summary>
    ''' Status description of the attribute
    ''' </summary>
    ReadOnly Property StatusDescription As String

    ''' <summary>
    ''' Status style 1 of the attribute
    ''' </summary>
    Property StatusStyle1 As String

    ''' <summary>
    ''' Default value of the attribute, set for single valued attributes
    ''' </summary>
    Property DefaultValue As String

    ''' <summary>
    ''' Lifecycle description of the attribute
    ''' </summary>
    ReadOnly Property LifeCycleDescription As String
    ''' <summary>
    ''' Description of the attribute
    ''' </summary>
    Property Description As String
    ''' <summary>
    ''' Short description of the attribute
    ''' </summary>
    ReadOnly Property ShortDescription As String
    ''' <summary>
    ''' Indicates if the attribute is secured
    ''' </summary>
    Property IsProtected As Enums.ThreeState
    ''' <summary>
    ''' Indicates if the attribute is single valued
    ''' </summary>
    ReadOnly Property IsSingleValued As Enums.NullableBool
    ''' <summary>
    ''' Indicates if the attribute inherits attributes
    ''' </summary>
    Property InheritAttributes As Enums.ThreeState
    ''' <summary>
    ''' Indicates when the attribute is effective from
    ''' </summary>
    Property EffectiveFrom As DateTimeOffset?
    ''' <summary>
    ''' Indicates when the attribute is effective until
    ''' </summary>
    Property EffectiveTill As DateTimeOffset?
    ''' <summary>
    ''' Indicates when the history of the attribute is logged
    ''' </summary>
    Property LogHistory As Enums.NullableBool

    ''' <summary>
    ''' Value list of the attribute, in case of value type char
    ''' </summary>
    ReadOnly Property ValueList As IReadOnlyCollection(Of Object)
    ''' <summary>
    ''' Single value of the attribute
    ''' </summary>
    Property Value As String

    ''' <summary>
    ''' Indicates if a comment is required when the attribute is changed
    ''' </summary>
    ReadOnly Property CommentRequired As Enums.NullableBool

#End Region

End Interface
End Namespace
