Imports System.Runtime.Serialization.Formatters

Namespace Model
    Public MustInherit Class BaseCodeMask
        Inherits AdvancedCustomFunction

        Private Const UNIQUE_CODE_MASK_STRUCTURE As String = "{RtCl}{YYYY}{MM}{DD}-{DayCounter}"
        ''' <summary>
        ''' The lazy group captures each placeholder name, e.g. YYYY from {YYYY}. Being lazy,
        ''' "{A}{B}" gives two matches instead of one spanning both.
        ''' </summary>
        Private ReadOnly mCodeMaskPattern As String = "{(.+?)}"

        Public MustOverride Property CodeMask As String
        Public MustOverride Property LogHistory As Boolean

        ''' <summary>
        ''' Any valid custom code will be automatically assigned to a derived code mask. This derived custom code will only be enqueued where needed.
        ''' Code masks for entities not directly holding a code (like R&D methods attached to requests, ...) make use of the initial requester.
        ''' To highlight the different code mask the in this case direct child code masks should automatically be appended with a special prefix.
        ''' For cases without request it is not possible to ensure different masks and reset values to a different date.
        ''' </summary>
        ''' <param name="aObjectContext"></param>
        ''' <param name="aChildContext"></param>
        ''' <param name="aReferenceDate"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function GetCodeMaskForSampleChild(Optional aObjectContext As ICustomizationObject = Nothing, Optional aChildContext As ICustomizationObject = Nothing, Optional aReferenceDate As DateTimeOffset? = Nothing) As String
            ' Same as GetCodeMask, but the API is told the mask is for a sample child.
            Return GetCodeMaskInternal(aObjectContext, aChildContext, aReferenceDate, True)
        End Function


        Public Overridable Function GetCodeMask(Optional aObjectContext As ICustomizationObject = Nothing, Optional aChildContext As ICustomizationObject = Nothing, Optional aReferenceDate As DateTimeOffset? = Nothing) As String
            Return GetCodeMaskInternal(aObjectContext, aChildContext, aReferenceDate)
        End Function

        ''' <summary>
        ''' Only the first matching interface supplies the description, checked in the order
        ''' request, sample, worksheet, specification. Any other context, including Nothing, leaves
        ''' the description Nothing.
        ''' </summary>
        Public Function GetCodeMaskInternal(Optional aObjectContext As ICustomizationObject = Nothing, Optional aChildContext As ICustomizationObject = Nothing, Optional aReferenceDate As DateTimeOffset? = Nothing, Optional aIsSampleChild As Boolean = False) As String
            Dim contextDescription As String = Nothing
            If TypeOf (aObjectContext) Is IRequest Then
                contextDescription = CType(aObjectContext, IRequest).ShortDescription
            ElseIf TypeOf (aObjectContext) Is ISample Then
                contextDescription = CType(aObjectContext, ISample).ShortDescription
            ElseIf TypeOf (aObjectContext) Is IWorksheet Then
                contextDescription = CType(aObjectContext, IWorksheet).ShortDescription
            ElseIf TypeOf (aObjectContext) Is ISpecification Then
                contextDescription = CType(aObjectContext, ISpecification).SpecificationValue
            End If

            ' aReferenceDate may be Nothing and is passed through unchanged. The "rq" argument is
            ' the same for every context type.
            Return Me.API.GenerateCodeMask(Me.CodeMask, aReferenceDate, contextDescription, "rq", aIsSampleChild)
        End Function

        Public ReadOnly Property CodeMaskPattern As String
            Get
                Return mCodeMaskPattern
            End Get
        End Property

        Public Sub New(aApi As RnD.API.IAPI)
            MyBase.New(aApi)
        End Sub
    End Class
End Namespace
