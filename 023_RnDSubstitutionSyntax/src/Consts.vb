''' <summary>
''' Holds the fixed strings of the substitution syntax and the object and property names it refers
''' to, grouped into nested classes. Syntax defines the keyword prefixes and the tag and delimiter
''' characters, plus tags built from them; the other classes list object names and per-object
''' property names. Every class has a private constructor and only constant or shared members, so
''' nothing is instantiated and each value is read through its class name. Because the outer class
''' is Friend, it is visible only inside its own assembly.
''' </summary>
Friend Class Consts

    ''' <summary>
    ''' The private constructor stops code outside the class from creating an instance, so members
    ''' are reached only through the class name.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Groups the characters and keywords that mark up a substitution expression, along with
    ''' opening tags made from a keyword and the keyword delimiter.
    ''' </summary>
    Public Class Syntax

        ''' <summary>
        ''' Keyword strings. The OpenTag properties below append the keyword delimiter to each one,
        ''' so changing a keyword also changes its opening tag.
        ''' </summary>
        Public Const Sql As String = "SQL"
        Public Const Vb As String = "VB"
        Public Const Obj As String = ""

        Public Const OpenTag As Char = "{"c
        Public Const CloseTag As Char = "}"c

        ''' <summary>
        ''' Separates a keyword from what follows it. Within Syntax, only the three OpenTag
        ''' properties use it; for example, Sql gives "SQL:".
        ''' </summary>
        Public Const KeywordDelimiter As Char = ":"c

        Public Const PropertyAccessOperator As Char = "."c

        Public Const ArgumentsOpenTag As Char = "("c
        Public Const ArgumentsCloseTag As Char = ")"c

        Public Const IndexingOpenTag As Char = "["c
        Public Const IndexingCloseTag As Char = "]"c

        Public Const EscapeCharacter As Char = "\"c
        ''' <summary>
        ''' ControlChars.Quote is the double-quote character, so StringDelimiter is a Char constant
        ''' with that value and can be joined into the string constants below at compile time.
        ''' </summary>
        Public Const StringDelimiter As Char = ControlChars.Quote

        ''' <summary>
        ''' ShortDescStartTag is [ followed by a double quote, and ShortDescEndTag is a double quote
        ''' followed by ]. The bracket is written as a literal rather than taken from
        ''' IndexingOpenTag or IndexingCloseTag, so changing those constants leaves these tags as
        ''' they are.
        ''' </summary>
        Public Const ShortDescStartTag As String = "[" + StringDelimiter
        Public Const ShortDescEndTag As String = StringDelimiter + "]"

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Computed on every read instead of stored. If the keyword has any characters, the
        ''' delimiter is appended, so Sql = "SQL" gives "SQL:"; otherwise the keyword is returned
        ''' without a delimiter.
        ''' </summary>
        Public Shared ReadOnly Property SqlOpenTag As String
            Get
                Return Sql + If(Sql.Length > 0, Consts.Syntax.KeywordDelimiter, String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Applies the same rule as SqlOpenTag to Vb, so it returns "VB:".
        ''' </summary>
        Public Shared ReadOnly Property VbOpenTag As String
            Get
                Return Vb + If(Vb.Length > 0, Consts.Syntax.KeywordDelimiter, String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' Applies the same rule to Obj, so whether the delimiter is appended depends only on
        ''' whether Obj has any characters.
        ''' </summary>
        Public Shared ReadOnly Property ObjOpenTag As String
            Get
                Return Obj + If(Obj.Length > 0, Consts.Syntax.KeywordDelimiter, String.Empty)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Object names, mostly in singular and plural pairs such as Request and Requests. Each value
    ''' is spelled exactly like its member name.
    ''' </summary>
    Public Class Objects
        Public Const Request As String = "Request"
        Public Const Requests As String = "Requests"
        Public Const Sample As String = "Sample"
        Public Const Samples As String = "Samples"
        Public Const ParameterGroup As String = "ParameterGroup"
        Public Const ParameterGroups As String = "ParameterGroups"
        Public Const Parameter As String = "Parameter"
        Public Const Parameters As String = "Parameters"
        Public Const Method As String = "Method"
        Public Const Methods As String = "Methods"
        Public Const User As String = "User"
        Public Const Users As String = "Users"
        Public Const UserProfiles As String = "UserProfiles"
        Public Const Attributes As String = "Attributes"
        Public Const InfoCards As String = "InfoCards"
        Public Const InfoFields As String = "InfoFields"
        Public Const Specification As String = "Specification"
        Public Const Plate As String = "Plate"
        Public Const SchedulerEvent As String = "SchedulerEvent"
        Public Const Task As String = "Task"
        Public Const TaskKeys As String = "TaskKeys"
        Public Const BomItem As String = "BomItem"

        Private Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Property names shared by several object kinds. Some values repeat in other classes here
    ''' (Parameter and Sample in Objects, Version in ParameterProperties), and because they are
    ''' plain equal strings, a comparison cannot tell which class a value came from.
    ''' </summary>
    Public Class ObjectProperties
        Public Const ID As String = "ID"
        Public Const Version As String = "Version"
        Public Const AccessRight As String = "AccessRight"
        Public Const AllowModify As String = "AllowModify"
        Public Const Alternative As String = "Alternative"
        Public Const AssignDate As String = "AssignDate"
        Public Const AssignedBy As String = "AssignedBy"
        Public Const AssignedByUserName As String = "AssignedByUserName"
        Public Const BomUsage As String = "BomUsage"
        Public Const ComponentLocation As String = "ComponentLocation"
        Public Const ComponentSp As String = "ComponentSp"
        Public Const ComponentSpVersion As String = "ComponentSpVersion"
        Public Const ConfirmAssign As String = "ConfirmAssign"
        Public Const CreatedByUsername As String = "CreatedByUsername"
        Public Const CreatedById As String = "CreatedById"
        Public Const CreationDate As String = "CreationDate"
        Public Const Date1 As String = "Date1"
        Public Const Date2 As String = "Date2"
        Public Const Date3 As String = "Date3"
        Public Const Date4 As String = "Date4"
        Public Const Date5 As String = "Date5"
        Public Const LogHistory As String = "LogHistory"
        Public Const Description As String = "Description"
        Public Const ExecutionEndDate As String = "ExecutionEndDate"
        Public Const ExecutionStartDate As String = "ExecutionStartDate"
        Public Const EndDate As String = "EndDate"
        Public Const StartDate As String = "StartDate"
        Public Const ScheduleID As String = "ScheduleID"
        Public Const Format As String = "Format"
        Public Const IsActive As String = "IsActive"
        Public Const ItemNumber As String = "ItemNumber"
        Public Const LabelFormat As String = "LabelFormat"
        Public Const LifeCycle As String = "LifeCycle"
        Public Const LifeCycleDescription As String = "LifeCycleDescription"
        Public Const LifeCycleVersion As String = "LifeCycleVersion"
        Public Const ManuallyAdded As String = "ManuallyAdded"
        Public Const ManuallyEntered As String = "ManuallyEntered"
        Public Const ModifyReason As String = "ModifyReason"
        Public Const Parameter As String = "Parameter"
        Public Const ParameterGroup As String = "ParameterGroup"
        Public Const ParameterGroupNode As String = "ParameterGroupNode"
        Public Const ParameterNode As String = "ParameterNode"
        Public Const Priority As String = "Priority"
        Public Const Reanalysis As String = "Reanalysis"
        Public Const Sample As String = "Sample"
        Public Const SamplingDate As String = "SamplingDate"
        Public Const ShortDescription As String = "ShortDescription"
        Public Const Status As String = "Status"
        Public Const StatusDescription As String = "StatusDescription"
        Public Const Unit As String = "Unit"
        Public Const ValueF As String = "ValueF"
        Public Const ValueS As String = "ValueS"
        Public Const EffectiveFrom As String = "EffectiveFrom"
        Public Const EffectiveTill As String = "EffectiveTill"
        Public Const Title As String = "Title"
        Private Sub New()
        End Sub
    End Class


    ''' <summary>
    ''' Property names for requests. ObjectType also appears in SpecificationProperties, and
    ''' HasAssignableSample also appears in SampleProperties, with identical values.
    ''' </summary>
    Public Class RequestProperties
        Public Const AllowAnySampleType As String = "AllowAnySampleType"
        Public Const AllowNewSample As String = "AllowNewSample"
        Public Const AssignableRequestTypes As String = "AssignableRequestTypes"
        Public Const HasAssignableSample As String = "HasAssignableSample"
        Public Const HasSample As String = "HasSample"
        Public Const NumberOfChildRequest As String = "NumberOfChildRequest"
        Public Const NumberOfSampleAssigned As String = "NumberOfSampleAssigned"
        Public Const ObjectType As String = "ObjectType"
        Public Const RequestClass As String = "RequestClass"
        Public Const RequestTemplate As String = "RequestTemplate"
        Public Const RequestTemplateType As String = "RequestTemplateType"
        Public Const RequestTemplateVersion As String = "RequestTemplateVersion"
        ''' <summary>
        ''' The spelling "Responsable" is part of the string value, so any text compared with these
        ''' two constants must use the same spelling.
        ''' </summary>
        Public Const ResponsableForHandlingOfRequest As String = "ResponsableForHandlingOfRequest"
        Public Const ResponsableForHandlingOfRequestUserName As String = "ResponsableForHandlingOfRequestUserName"


        Private Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' Property names for specifications; ObjectType has the same value as
    ''' RequestProperties.ObjectType.
    ''' </summary>
    Public Class SpecificationProperties
        Public Const SpecificationValue As String = "SpecificationValue"
        Public Const ObjectType As String = "ObjectType"
        Public Const SpType As String = "SpType"
        Public Const SpTypeShortDescription As String = "SpTypeShortDescription"
        Public Const MaterialId As String = "MaterialId"
        Public Const CreatedOn As String = "CreatedOn"
        Public Const FrameShortDescription As String = "FrameShortDescription"
        Public Const FrameDescription As String = "FrameDescription"
        Public Const FrameId As String = "FrameId"
        Public Const FrameVersion As String = "FrameVersion"
        Public Const CreatedBy As String = "CreatedBy"

        Private Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' Property names for samples; Request has the same value as Objects.Request.
    ''' </summary>
    Public Class SampleProperties
        Public Const AllowAnyParameterProfile As String = "AllowAnyParameterProfile"
        Public Const HasAssignableSample As String = "HasAssignableSample"
        Public Const Request As String = "Request"
        Public Const SampleClass As String = "SampleClass"
        Public Const SampleType As String = "SampleType"
        Public Const SampleTypeShortDescription As String = "SampleTypeShortDescription"
        Public Const SampleTypeVersion As String = "SampleTypeVersion"
        Public Const ShelfLifeUnit As String = "ShelfLifeUnit"
        Public Const ShelfLifeValue As String = "ShelfLifeValue"
        Public Const Study As String = "Study"
        Private Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' Property names for parameter groups. ContextKey1 through ContextKey5 are five separate
    ''' constants, so another key would need another constant.
    ''' </summary>
    Public Class ParameterGroupProperties
        Public Const Active As String = "Active"
        Public Const AllowAnyParameter As String = "AllowAnyParameter"
        Public Const Delay As String = "Delay"
        Public Const DelayUnit As String = "DelayUnit"
        Public Const Executor As String = "Executor"
        Public Const ExecutorUserName As String = "ExecutorUserName"
        Public Const LastComment As String = "LastComment"
        Public Const NeverCreateMethods As String = "NeverCreateMethods"
        ''' <remarks>Custom Parameter Group Class</remarks>
        Public Const ParameterGroupClass As String = "ParameterGroupClass"
        Public Const Context As String = "Context"
        Public Const ContextKey1 As String = "ContextKey1"
        Public Const ContextKey2 As String = "ContextKey2"
        Public Const ContextKey3 As String = "ContextKey3"
        Public Const ContextKey4 As String = "ContextKey4"
        Public Const ContextKey5 As String = "ContextKey5"
        Public Const ParameterProfileVersion As String = "ParameterProfileVersion"
        Public Const PlannedExecutor As String = "PlannedExecutor"
        Public Const PlannedExecutorUserName As String = "PlannedExecutorUserName"

        Private Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' Property names for parameters. ValidLimits and ValidSpecs each come in A, B and C forms, and
    ''' Version has the same value as ObjectProperties.Version.
    ''' </summary>
    Public Class ParameterProperties
        'Parameter
        Public Const AllowAnyMethod As String = "AllowAnyMethod"
        Public Const CalculationMethod As String = "CalculationMethod"
        Public Const ConfirmUid As String = "ConfirmUid"
        Public Const ParameterGroupShortDescription As String = "ParameterGroupShortDescription"
        Public Const ValidLimitsA As String = "ValidLimitsA"
        Public Const ValidLimitsB As String = "ValidLimitsB"
        Public Const ValidLimitsC As String = "ValidLimitsC"
        Public Const ValidSpecsA As String = "ValidSpecsA"
        Public Const ValidSpecsB As String = "ValidSpecsB"
        Public Const ValidSpecsC As String = "ValidSpecsC"
        Public Const Version As String = "Version"

        Private Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' Property names for methods; Method has the same value as Objects.Method.
    ''' </summary>
    Public Class MethodProperties
        'Method
        Public Const Calibration As String = "Calibration"
        Public Const Completed As String = "Completed"
        Public Const ConfirmComplete As String = "ConfirmComplete"
        Public Const Method As String = "Method"
        Public Const MethodDefinitionVersion As String = "MethodDefinitionVersion"
        Public Const MethodNode As String = "MethodNode"
        Public Const SampleId As String = "SampleId"
        Public Const SampleShortDescription As String = "SampleShortDescription"

        Private Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' Property names for users.
    ''' </summary>
    Public Class UserProperties
        Public Const UserName As String = "UserName"
        Public Const Contact As String = "Contact"
        Public Const IsTemplate As String = "IsTemplate"
        Public Const LanguageId As String = "LanguageId"

        Private Sub New()

        End Sub
    End Class
End Class
