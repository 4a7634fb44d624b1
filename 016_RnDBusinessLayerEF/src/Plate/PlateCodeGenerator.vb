' Produces a plate's unique code by trying TryGetCodeMask with the record's PL_UC value and the
' DTO, else falling back to the base Generate using the predefined UNIQUE_CODE_MASK.
Imports LorriVio.Logger

Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.Model
Imports RnD.Model.EF

Namespace Plate
    Public Class PlateCodeGenerator
        Inherits UniqueCodeGenerator

        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(PlateCodeGenerator))

        ''' <summary>
        ''' Friend, so only code in this assembly can create it; the session goes straight to the
        ''' base generator.
        ''' </summary>
        Friend Sub New(aSession As Global.RnD.BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>The object type whose default unique code mask UNIQUE_CODE_MASK reads.</summary>
        Protected Overrides ReadOnly Property DefaultMaskFor As RnD.Common.Enums.ObjectType
            Get
                Return RnD.Common.Enums.ObjectType.Plate
            End Get
        End Property

        Public Overloads Function Generate(aContext As PlateFullDTO, aRndvPlt As RndvPlt, aReferenceDate As DateTimeOffset?) As String
            Dim mask As String = Nothing

            ' On success, the string written into mask is returned unchanged as the code.
            If TryGetCodeMask(Of IPlate)(aRndvPlt.PL_UC, aContext, mask, aReferenceDate) Then
                Return mask
            End If

            Log.InfoFormat("The predefined code mask: {0} has to be used.", New Object() {UNIQUE_CODE_MASK})

            ' The same reference date is forwarded, so both paths use it.
            Return Generate(aContext, UNIQUE_CODE_MASK, aReferenceDate, Nothing)
        End Function
    End Class
End Namespace
