Imports PostSharp.Aspects

' The specification layer's own aspects, on the PostSharp stand-in's bases. Nothing is woven (PostSharp
' is a stand-in here): these aspects are inert markers that keep the settings their users give.

''' <summary>Logs an exception of the marked method and does not throw it on.</summary>
<Serializable>
Public Class LogAndDontThrowAspect
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Hands the calls of the marked method to the given interceptor.</summary>
<Serializable>
Public Class Intercept
    Inherits OnMethodBoundaryAspect

    Public Sub New(aInterceptorType As Type)
        InterceptorType = aInterceptorType
    End Sub

    Public ReadOnly Property InterceptorType As Type
End Class

''' <summary>The interceptor that writes the calls of bill of material layout methods to the manufacturing log.</summary>
Public Class ManufacturingLogger
End Class

''' <summary>Caches the result of the marked method for its arguments.</summary>
<Serializable>
Public Class Memoize
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Runs the marked method in a transaction scope.</summary>
<Serializable>
Public Class TxScope
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Sets the session context for the marked method.</summary>
<Serializable>
Public Class SetContext
    Inherits OnMethodBoundaryAspect
End Class

Namespace Global.AspectOriented

    ''' <summary>Marks the entry and exit of the marked method.</summary>
    <Serializable>
    Public Class BoundaryAspect
        Inherits OnMethodBoundaryAspect
    End Class

End Namespace

Namespace Global.RnD.Common.Trace.Aspect

    ''' <summary>Traces calls of the marked method under the given name.</summary>
    <Serializable>
    Public Class Trace
        Inherits OnMethodBoundaryAspect

        Public Sub New(aName As String)
            Name = aName
        End Sub

        Public ReadOnly Property Name As String
    End Class

End Namespace

Namespace Global.RnD.Common.Attributes.Aspects

    ''' <summary>Tracks the changes the marked method makes to business objects on update.</summary>
    <Serializable>
    Public Class TrackBusinessObjectChangesUpdate
        Inherits OnMethodBoundaryAspect
    End Class

End Namespace
