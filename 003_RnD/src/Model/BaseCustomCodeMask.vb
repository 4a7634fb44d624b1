' Builds a code mask string for a request, sample or worksheet: it takes that object's short
' description and a date, then passes them with the subclass's CodeMask to the API's mask
' generator. Subclasses must supply CodeMask and LogHistory. The class is marked obsolete in
' favour of BaseCodeMask.
Imports RnD.Common.CustomFunctions
Imports RnD.API
Imports RnD.Model

Namespace Model
<Obsolete("This method is obsolete and will be removed in the next major version. Use BaseCodeMask instead")>
Public MustInherit Class BaseCustomCodeMask
    Inherits AdvancedCustomFunction

#Region "Fields"
    ''' <summary>
    ''' Regex that matches each brace-enclosed token lazily, so "{a}{b}" gives two matches instead
    ''' of one spanning both.
    ''' </summary>
    Private ReadOnly mCodeMaskPattern As String = "{(.+?)}"
#End Region

#Region "Constructor"
    Public Sub New(ByVal aApi As IAPI)
        MyBase.New(aApi)
    End Sub
#End Region

#Region "Public Methods"
    Public Overridable Function GetCodeMask(Optional ByVal aObjectContext As ICustomizationObject = Nothing) As String
        ' Try to get Starting short description
        Dim lShortdescription As String = Nothing
        Dim lSamplingDate As DateTimeOffset?

        ' Checks run in the order Request, Sample, Worksheet. If the context is Nothing or some
        ' other type, both the description and the date stay Nothing and reach the generator
        ' unset.
        If TypeOf aObjectContext Is IRequest Then
            Dim lRequest As IRequest = CType(aObjectContext, IRequest)

            lShortdescription = lRequest.ShortDescription
            lSamplingDate = lRequest.SamplingDate
        ElseIf TypeOf aObjectContext Is ISample Then
            Dim lSample As ISample = CType(aObjectContext, ISample)

            lShortdescription = lSample.ShortDescription
            lSamplingDate = lSample.SamplingDate

        ElseIf TypeOf aObjectContext Is IWorksheet Then
            Dim lWorksheet As IWorksheet = CType(aObjectContext, IWorksheet)

            lShortdescription = lWorksheet.ShortDescription
            ' This code reads no sampling date from a worksheet, so its creation date fills that
            ' slot.
            lSamplingDate = lWorksheet.CreationDate
        End If

        Return API.GenerateCodeMask(CodeMask, lSamplingDate, lShortdescription, "rq", False)
    End Function
#End Region

#Region "Properties"
    Public MustOverride Property CodeMask As String
    Public MustOverride Property LogHistory As Boolean

    Public ReadOnly Property CodeMaskPattern As String
        Get
            Return mCodeMaskPattern
        End Get
    End Property
#End Region

End Class
End Namespace
