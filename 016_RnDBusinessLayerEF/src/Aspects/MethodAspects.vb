Imports PostSharp.Aspects
Imports System.Transactions

' The business layer's own aspects, on the PostSharp stand-in's bases. Nothing is woven (PostSharp
' is a stand-in here): these aspects are inert markers that keep the settings their users give.

''' <summary>Traces calls of the marked method under the given logging categories.</summary>
<Serializable>
Public Class Traced
    Inherits OnMethodBoundaryAspect

    Public Property Category As Global.PostSharp.RnD.Patterns.Logging.Categories
End Class

''' <summary>Profiles calls of the marked method.</summary>
<Serializable>
Public Class Profiling
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Traces the exit of the marked method.</summary>
<Serializable>
Public Class ExitTracingAspect
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Times calls of the marked method.</summary>
<Serializable>
Public Class TimeAttribute
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Traces calls of the marked method.</summary>
<Serializable>
Public Class TraceAttribute
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>The business processes a marked method belongs to.</summary>
Public Enum ProcessType
    PT_809
End Enum

''' <summary>Marks the method as a step of the given business process, with the flag its callers give.</summary>
<Serializable>
Public Class ProcessAttribute
    Inherits OnMethodBoundaryAspect

    Public Sub New(aProcessType As ProcessType, aFlag As Boolean)
        ProcessType = aProcessType
        Flag = aFlag
    End Sub

    Public ReadOnly Property ProcessType As ProcessType
    Public ReadOnly Property Flag As Boolean
End Class

''' <summary>Hooks the authorization the marked method computes.</summary>
<Serializable>
Public Class AuthorizationHook
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Checks that a status change whose transition requires a comment has one (the marked method makes the check itself).</summary>
<Serializable>
Public Class ValidateStatusTransitionCommentRequired
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Titles the log entries of the marked method's calls.</summary>
<Serializable>
Public Class TitleAttribute
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Logs calls of the marked method at debug level.</summary>
<Serializable>
Public Class LogMethodAsDebug
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Keeps the custom messages of the marked method out of the log.</summary>
<Serializable>
Public Class BlockCustomMessagesFromLogging
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Runs the marked method in a transaction scope of the given option.</summary>
<Serializable>
Public Class TransactionAttribute
    Inherits OnMethodBoundaryAspect

    Public Sub New(aScopeOption As TransactionScopeOption)
        ScopeOption = aScopeOption
    End Sub

    Public ReadOnly Property ScopeOption As TransactionScopeOption
End Class

''' <summary>Runs the marked method in a transaction scope of its own.</summary>
<Serializable>
Public Class ExplicitTransactionScope
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Monitors the task the marked method's calls run in.</summary>
<Serializable>
Public Class TaskMonitor
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Opens the business session the marked method works in.</summary>
<Serializable>
Public Class SessionAspect
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Logs calls of the marked method, with arguments and result when asked.</summary>
<Serializable>
Public Class LoggingAspect
    Inherits OnMethodBoundaryAspect

    Public Property LogArgsResult As Boolean
End Class

''' <summary>Records the order of execution; FirstInCall marks the outermost call.</summary>
<Serializable>
Public Class ExecOrderAspect
    Inherits OnMethodBoundaryAspect

    Public Property FirstInCall As Boolean
End Class

''' <summary>Handles the exceptions of the marked method.</summary>
<Serializable>
Public Class ErrorHandlingAspect
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Sets the activity context of the marked method's calls.</summary>
<Serializable>
Public Class ActivityContextAspect
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Marks a query method whose result is built from several query expressions (filter, scan, projection).</summary>
<Serializable>
Public Class MultiExpressionQuery
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Marks a member that is exposed on purpose although its visibility is narrower.</summary>
<AttributeUsage(AttributeTargets.All)>
Public Class IntentionallyExposedAttribute
    Inherits System.Attribute
End Class

''' <summary>Marks the method that saves the changes between a new and an old list of items.</summary>
<Serializable>
Public Class UpdateAttribute
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>Marks the method that inserts a list of new items.</summary>
<Serializable>
Public Class InsertAttribute
    Inherits OnMethodBoundaryAspect
End Class

''' <summary>The kinds of referenced objects a version's in-use verification looks at.</summary>
Public Enum ReferencedVerificationType
    Infofields
End Enum

''' <summary>Verifies whether the version the marked method starts from is in use by referenced objects of the given kind.</summary>
<Serializable>
Public Class SupportVersioningInUseVerification
    Inherits OnMethodBoundaryAspect

    Public Property aReferencedType As ReferencedVerificationType
End Class

Namespace Aspects

    ''' <summary>Writes calls of the marked method to the log.</summary>
    <Serializable>
    Public Class WriteLog
        Inherits OnMethodBoundaryAspect
    End Class

    ''' <summary>Traces the calls of the marked class's business methods.</summary>
    <Serializable>
    Public Class BusinessLayerTracingAspect
        Inherits OnMethodBoundaryAspect
    End Class

    Namespace LoggerAspect

        ''' <summary>Logs calls of the marked method.</summary>
        <Serializable>
        Public Class LogMethod
            Inherits OnMethodBoundaryAspect
        End Class

        ''' <summary>Logs the exceptions of the marked members, then applies the exception policy.</summary>
        <Serializable>
        Public Class LogException
            Inherits OnMethodBoundaryAspect

            Public Enum enuExceptionPolicy
                Rethrow
            End Enum

            Public Property ExceptionPolicy As enuExceptionPolicy
        End Class

    End Namespace

End Namespace

Namespace Interceptors.Logging

    ''' <summary>Traces the execution of the marked method.</summary>
    <Serializable>
    Public Class TraceMethodExecution
        Inherits OnMethodBoundaryAspect
    End Class

End Namespace

Namespace Global.Interceptor

    ''' <summary>Logs the exceptions of the marked method.</summary>
    <Serializable>
    Public Class LogExceptions
        Inherits OnMethodBoundaryAspect
    End Class

End Namespace

Namespace Global.MethodBoundaryAspect.Fody.Attributes

    ''' <summary>Logs calls of the marked method at debug level.</summary>
    <Serializable>
    Public Class DebugLogger
        Inherits OnMethodBoundaryAspect
    End Class

End Namespace

Namespace Global.LightAspects

    ''' <summary>Logs calls of the marked method at debug level, with what it is asked to add.</summary>
    <Serializable>
    Public Class DebugLogger
        Inherits OnMethodBoundaryAspect

        Public Property LogArguments As Boolean
        Public Property LogResult As Boolean
        Public Property LogTime As Boolean
    End Class

End Namespace

Namespace Global.PostSharp.RnD.Patterns.Logging

    ''' <summary>The categories a trace is written under.</summary>
    <Flags>
    Public Enum Categories
        BusinessComponents = 1
        Authorization = 2
    End Enum

End Namespace

Namespace Global.RnD.Common.AOP

    ''' <summary>Traces calls of the marked method under the given trace id.</summary>
    <Serializable>
    Public Class TraceAspect
        Inherits OnMethodBoundaryAspect

        Public Sub New(aTraceId As Integer)
            TraceId = aTraceId
        End Sub

        Public ReadOnly Property TraceId As Integer
    End Class

End Namespace

Namespace Global.RnD.Common.PostSharp.Aspects

    ''' <summary>The parts of the product whose performance is measured.</summary>
    Public Enum Category
        BusinessLayer
    End Enum

    ''' <summary>Measures the performance of the marked method under the given name.</summary>
    <Serializable>
    Public Class WithPerformanceInformation
        Inherits OnMethodBoundaryAspect

        Public Sub New(aName As String)
            Name = aName
        End Sub

        Public ReadOnly Property Name As String
    End Class

    ''' <summary>Sums the performance of the marked method into its category's total.</summary>
    <Serializable>
    Public Class TotalPerformanceInformationAspect
        Inherits OnMethodBoundaryAspect

        Public Sub New(aCategory As Category)
            Category = aCategory
        End Sub

        Public ReadOnly Property Category As Category
    End Class

End Namespace

Namespace Global.RnD.BusinessLayer.Interfaces.Interfaces.Aspect

    ''' <summary>Tracks the completion of the marked method.</summary>
    <Serializable>
    Public Class MethodCompleteTracking
        Inherits OnMethodBoundaryAspect
    End Class

End Namespace
