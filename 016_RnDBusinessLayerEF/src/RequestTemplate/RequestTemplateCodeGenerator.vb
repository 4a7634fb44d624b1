Imports LorriVio.Logger

Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace RequestTemplate
Public Class RequestTemplateCodeGenerator
    Inherits UniqueCodeGenerator
    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(RequestTemplateCodeGenerator))

    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>The object type whose default unique code mask UNIQUE_CODE_MASK reads.</summary>
    Protected Overrides ReadOnly Property DefaultMaskFor As RnD.Common.Enums.ObjectType
        Get
            Return RnD.Common.Enums.ObjectType.RequestTemplate
        End Get
    End Property

    ''' <summary>
    ''' With no reference date, Nothing is passed on to the two-argument overload.
    ''' </summary>
    Public Overloads Function Generate(ByVal aRequestTemplate As RequestTemplateRecord) As String
        Return Generate(aRequestTemplate, Nothing)
    End Function

    ''' <summary>
    ''' generates the code for a request template
    ''' </summary>
    ''' <param name="aRequestTemplate">requestTemplate for which the code should be generated</param>
    ''' <param name="aReferenceDate">datetime of invocation or queuing (if any)  by the unit of the "side column" and seconds </param>
    ''' <returns>the generated unique code</returns>
    Public Overloads Function Generate(ByVal aRequestTemplate As RequestTemplateRecord, ByVal aReferenceDate As DateTimeOffset?) As String
        ' Every request template uses the standard mask; the logged mask is the one passed to the
        ' base generator with "rq".
        Log.InfoFormat("The predefined code mask: {0} has to be used.", UNIQUE_CODE_MASK_STRUCTURE)
        Return Generate(UNIQUE_CODE_MASK_STRUCTURE, aReferenceDate, Nothing, "rq")
    End Function



End Class
End Namespace
