Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Documents
Public Class DocumentCodeGenerator
  Inherits Common.UniqueCodeGenerator

  Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
    MyBase.New(aSession)
  End Sub

  Public Overloads Function Generate(aContext As DocumentDTO,
                                     aRndvDcTp As RndvDcTp,
                                     Optional aReferenceDate As DateTimeOffset? = Nothing) As String
    Dim lCodeMask As String = Nothing
    ' The value TryGetCodeMask fills in is returned as the finished code, and aReferenceDate is
    ' not passed to it; only the default pattern uses the date.
    If TryGetCodeMask(Of Global.RnD.Model.IDocument)(aRndvDcTp.DC_UC, aContext, lCodeMask) Then
      Return lCodeMask
    Else
      Return MyBase.Generate(aContext, Common.UniqueCodeGenerator.UNIQUE_CODE_MASK, aReferenceDate)
    End If
  End Function

  Public Overloads Function Generate(Optional aReferenceDate As DateTimeOffset? = Nothing) As String
    ' Request codes always use the default pattern with the fixed "rq" prefix.
    Return Generate(Common.UniqueCodeGenerator.UNIQUE_CODE_MASK, aReferenceDate, Nothing, "rq")
  End Function

End Class
End Namespace
