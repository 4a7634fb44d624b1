' Produces unique codes for documents: a mask configured on the document type takes priority, and
' otherwise the inherited generator applies the default document mask.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace Documents
Public Class DocumentCodeGenerator
  Inherits Common.UniqueCodeGenerator

  Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
    MyBase.New(aSession)
  End Sub

  ''' <summary>The object type whose default unique code mask UNIQUE_CODE_MASK reads.</summary>
  Protected Overrides ReadOnly Property DefaultMaskFor As RnD.Common.Enums.ObjectType
      Get
          Return RnD.Common.Enums.ObjectType.Document
      End Get
  End Property

  Public Overloads Function Generate(aContext As DocumentDTO,
                                     aRndvDcTp As RndvDcTp,
                                     Optional aReferenceDate As DateTimeOffset? = Nothing) As String
    Dim lCodeMask As String = Nothing
    ' When the type's DC_UC yields a mask, that output is returned as the code itself, and the
    ' reference date is then not used.
    If TryGetCodeMask(Of Global.RnD.Model.IDocument)(aRndvDcTp.DC_UC, aContext, lCodeMask) Then
      Return lCodeMask
    Else
      Return MyBase.Generate(aContext, UNIQUE_CODE_MASK, aReferenceDate)
    End If
  End Function

  ''' <summary>
  ''' Without a document context, Nothing and the literal "rq" go to the inherited overload.
  ''' </summary>
  Public Overloads Function Generate(Optional aReferenceDate As DateTimeOffset? = Nothing) As String
    Return Generate(UNIQUE_CODE_MASK, aReferenceDate, Nothing, "rq")
  End Function

End Class
End Namespace
