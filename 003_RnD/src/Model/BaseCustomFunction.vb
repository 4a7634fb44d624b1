' Base for custom functions. On construction it gets a logger and reads the
' CustomFunctionAttribute from the runtime subclass, and ShortDescription and CustomFunctionType
' just return that attribute's values. IsOf and IsLike wrap Type.IsAssignableFrom for type checks.
Imports RnD.Common.Enums
Imports RnD.Attributes
Imports RnD.Common.CustomFunctions
Imports LorriVio.Logger

Namespace Model
Public Class BaseCustomFunction
    Implements IBaseCustomFunction, IBaseCustomCalculation

#Region "Fields"
    Private ReadOnly mLog As ILog
    Private ReadOnly mCustomFunctionAttributes As CustomFunctionAttribute
#End Region

#Region "Properties"

    Protected ReadOnly Property Log() As ILog
        Get
            Return mLog
        End Get
    End Property

#End Region

#Region "Constructor"
    Public Sub New()
        mLog = LogManager.GetLogger(Me.GetType())
        ' Uses Me.GetType(), so the attribute must sit on the concrete subclass. If it is missing,
        ' the field is Nothing and reading ShortDescription or CustomFunctionType throws
        ' NullReferenceException.
        mCustomFunctionAttributes = CType([Attribute].GetCustomAttribute(Me.GetType(), GetType(CustomFunctionAttribute)), CustomFunctionAttribute)
    End Sub
#End Region

#Region "Public Methods"
    Public Function IsOf(aRefType As Type, aType As Type) As Boolean Implements IBaseCustomCalculation.IsOf
        ' True when aType is aRefType or derives from or implements it; for example,
        ' IsOf(GetType(Object), GetType(String)) is True and the reverse is False.
        Return aRefType.IsAssignableFrom(aType)
    End Function

    Public Function IsLike(Of T)(aType As Type) As Boolean Implements IBaseCustomCalculation.IsLike
        Return GetType(T).IsAssignableFrom(aType)
    End Function

    ReadOnly Property ShortDescription As String Implements IBaseCustomFunction.ShortDescription
        Get
            Return mCustomFunctionAttributes.CustomFunctionShortDescription
        End Get
    End Property

    ReadOnly Property CustomFunctionType As IEnumerable(Of CustomFunctionType) Implements IBaseCustomFunction.CustomFunctionType
        Get
            Return mCustomFunctionAttributes.CustomFunctionType
        End Get
    End Property

#End Region

End Class
End Namespace
