' Copies an RndvAl entity's fields onto an AllergenDTO, creating the DTO when none is passed.
Imports PostSharp
Imports PostSharp.Aspects

Imports LorriVio.Logger

Imports RnD
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model


Namespace ModelAssemblers

    Public Class AllergenAssembler

#Region " Mapping "

        ''' <summary>
        '''   Maps source <see cref="RndvAl" /> object to destination
        '''   <see cref="AllergenDTO" /> object.
        ''' </summary>
        Friend Sub Map(ByVal aSource As RndvAl, ByRef aDest As AllergenDTO)

            ' ByRef lets a newly created DTO reach the caller; a DTO passed in is filled in place.
            If (aDest Is Nothing) Then
                aDest = New AllergenDTO
            End If

            ' aSource must not be Nothing, since its members are read without a check.
            aDest.ID = aSource.AL

            aDest.Active = aSource.ACTIVE

            aDest.LifeCycle = aSource.LC
            aDest.LifeCycleVersion = aSource.LC_VERSION

            aDest.Description = aSource.DESCRIPTION

            aDest.ShortDescription = aSource.SHORT_DESC

        End Sub

#End Region

    End Class

End Namespace
