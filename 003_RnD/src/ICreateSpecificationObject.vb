''' <summary>
''' Interface to specify the parameters for action to create a specification
''' </summary>
Public Interface ICreateSpecificationObject

    ''' <summary>
    ''' Specification prefix
    ''' </summary>
    Property FrameNumber() As String

    ''' <summary>
    ''' Gets or sets the description.
    ''' </summary>
    ''' <value>The description.</value>
    Property MaterialValue() As String

    ''' <summary>
    ''' Gets or sets the short description.
    ''' </summary>
    ''' <value>The short description.</value>
    Property MaterialDescription() As String

    ''' <summary>
    ''' Gets or sets the type of the specification
    ''' </summary>
    ''' <value>The type of the specification.</value>
    Property SpecificationType() As Nullable(Of Decimal)

    ''' <summary>
    ''' Life cycle definition ID
    ''' </summary>
    Property LifeCycle() As Nullable(Of Decimal)

    ''' <summary>
    ''' Specification context ID
    ''' </summary>
    Property Context() As Decimal

    ''' <summary>
    ''' Specification context key 1
    ''' </summary>
    Property ContextKey1() As String

    ''' <summary>
    ''' Specification context key 2
    ''' </summary>
    Property ContextKey2() As String

    ''' <summary>
    ''' Specification context key 3
    ''' </summary>
    Property ContextKey3() As String

    ''' <summary>
    ''' Specification context key 4
    ''' </summary>
    Property ContextKey4() As String

    ''' <summary>
    ''' Specification context key 5
    ''' </summary>
    Property ContextKey5() As String

End Interface
