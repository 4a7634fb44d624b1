' Copies a synonym entity's id, active flag, life cycle and version, and descriptions onto a
' synonym header DTO.
Imports System.Diagnostics.CodeAnalysis
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Model.EF

Namespace ModelAssemblers
Public Class SynonymAssembler

    ''' <summary>
    ''' Maps the Synonym EF model to the relevant DTO
    ''' </summary>
    <ExcludeFromCodeCoverage>
    Friend Sub Map(ByVal aSource As RndvSyn, ByRef aDest As SynonymHeaderDTO)
        ' Because aDest is passed ByRef, a caller that passes Nothing gets back a newly created
        ' DTO. An existing DTO is filled in place and keeps its other properties.
        If aDest Is Nothing Then
            aDest = New SynonymHeaderDTO
        End If

        aDest.ID = aSource.SY
        aDest.Active = aSource.ACTIVE
        aDest.LifeCycle = aSource.LC
        aDest.LifeCycleVersion = aSource.LC_VERSION
        aDest.Description = aSource.DESCRIPTION
        aDest.ShortDescription = aSource.SHORT_DESC
    End Sub

End Class
End Namespace
