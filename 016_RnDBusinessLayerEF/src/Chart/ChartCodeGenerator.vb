Imports PostSharp.Patterns.Model
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Attributes.Licenses
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.MultiTimezone.NodaTime

Namespace Chart
Public Class ChartCodeGenerator
    Inherits UniqueCodeGenerator

    ''' <summary>
    ''' default ctor
    ''' </summary>
    ''' <param name="aSession">current session</param>
    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>The object type whose default unique code mask UNIQUE_CODE_MASK reads.</summary>
    Protected Overrides ReadOnly Property DefaultMaskFor As RnD.Common.Enums.ObjectType
        Get
            Return RnD.Common.Enums.ObjectType.Chart
        End Get
    End Property


    ''' <summary>
    ''' Generate a unique code
    ''' </summary>
    ''' <param name="aContext">context for the unique code, can be substituted by substitution syntax (<see cref="T:RnD.SubstitutionSyntax.ISubstitutionSyntax" />)</param>
    ''' <returns>generated / substituted value</returns>
    ''' <remarks>CHFSD015</remarks>
    <ChartLicense>
    Public Function Generate(ByVal aContext As ChartFullDTO, ByVal aRndvCy As RndvCy, Optional ByVal aReferenceDate As DateTimeOffset? = Nothing) As String
        Dim lResult As String
        Dim lMask As String = Nothing
        ' A code mask set on the chart type (CH_UC) wins, and its evaluated text is returned as
        ' is, so aReferenceDate only affects the default mask. aRndvCy must not be Nothing,
        ' because CH_UC is read in every case.
        If TryGetCodeMask(Of IChart)(aRndvCy.CH_UC, aContext, lMask) Then
            lResult = lMask
        Else
            ' No mask on the chart type, so the base generator builds the code from the default
            ' unique-code mask.
            lResult = MyBase.Generate(aContext, UNIQUE_CODE_MASK, aReferenceDate)
        End If
        Return lResult

    End Function
End Class
End Namespace
