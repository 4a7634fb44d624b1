' Generates unique codes for sample types by handing the base UniqueCodeGenerator the mask that it
' reads for the SampleType object type.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Common

Namespace SampleType
    Public Class SampleTypeCodeGenerator
        Inherits UniqueCodeGenerator

        Friend Sub New(aSession As ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>The object type whose default unique code mask UNIQUE_CODE_MASK reads.</summary>
        Protected Overrides ReadOnly Property DefaultMaskFor As RnD.Common.Enums.ObjectType
            Get
                Return RnD.Common.Enums.ObjectType.SampleType
            End Get
        End Property

        ''' <summary>
        ''' The optional reference date is forwarded unchanged together with UNIQUE_CODE_MASK,
        ''' Nothing and "rq" to the base Generate, which builds the code.
        ''' </summary>
        Public Overloads Function Generate(Optional aReferenceDate As DateTimeOffset? = Nothing) As String
            Return MyBase.Generate(UNIQUE_CODE_MASK, aReferenceDate, Nothing, "rq")
        End Function

    End Class
End Namespace
