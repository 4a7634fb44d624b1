' Produces worksheet codes by first trying the mask from the worksheet type's WS_UC value, then
' falling back to the inherited generator with the worksheet default mask.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Namespace Worksheet
Public Class WorksheetCodeGenerator
  Inherits UniqueCodeGenerator

  Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(WorksheetCodeGenerator))


  Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
    MyBase.New(aSession)
  End Sub

  ''' <summary>The object type whose default unique code mask UNIQUE_CODE_MASK reads.</summary>
  Protected Overrides ReadOnly Property DefaultMaskFor As RnD.Common.Enums.ObjectType
      Get
          Return RnD.Common.Enums.ObjectType.Worksheet
      End Get
  End Property


  ''' <summary>
  ''' The same aReferenceDate goes unchanged to both the WS_UC attempt and the fallback.
  ''' </summary>
  Public Overloads Function Generate(ByVal aContext As WorksheetFullDTO, aRndvWt As RndvWt, ByVal aReferenceDate As DateTimeOffset?) As String
    Dim msk As String = Nothing
    ' On success, the string TryGetCodeMask fills is returned as-is, without calling base
    ' Generate.
    If TryGetCodeMask(Of RnD.Model.IWorksheet)(aRndvWt.WS_UC, aContext, msk, aReferenceDate) Then Return msk

    Log.InfoFormat("The predefined code mask: {0} has to be used.", New Object() {UNIQUE_CODE_MASK})
    ' The fallback passes Nothing as the last argument.
    Return Generate(aContext, UNIQUE_CODE_MASK, aReferenceDate, Nothing)
  End Function

End Class
End Namespace
