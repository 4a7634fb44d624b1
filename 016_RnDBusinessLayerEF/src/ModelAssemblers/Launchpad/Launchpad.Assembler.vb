' Converts between the RndvLp entity and LaunchpadDTO in both directions. Reading goes through one
' expression that is compiled on first use and then cached in a shared field. Writing copies the
' same four fields by hand onto an entity the caller already holds.
Imports System.Linq.Expressions
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model.Launchpad
Imports RnD.Model.EF

Namespace ModelAssemblers.Launchpad
    Public Class LaunchpadAssembler

#Region " Explicit projections "

        ''' <summary>
        ''' Because this is an expression tree rather than a delegate, it can be handed to a LINQ
        ''' query provider as a projection as well as compiled for in-memory use.
        ''' </summary>
        Friend Shared ReadOnly RndvLp_Dto As Expression(Of Func(Of RndvLp, LaunchpadDTO)) =
        Function(aSource As RndvLp) New LaunchpadDTO With {
             .ID = aSource.LP,
             .ShortDescription = aSource.SHORT_DESC,
             .Type = aSource.TYPE,
             .Owner = aSource.OWNER
            }

        Private Shared _RndvLp_DtoCompiled As Func(Of RndvLp, LaunchpadDTO)
        Private Shared ReadOnly Property RndvLp_DtoCompiled As Func(Of RndvLp, LaunchpadDTO)
            Get
                ' Compilation is costly, so it runs only when the cached delegate is still Nothing
                ' and is reused afterwards.
                If _RndvLp_DtoCompiled Is Nothing Then _RndvLp_DtoCompiled = RndvLp_Dto.Compile()
                Return _RndvLp_DtoCompiled
            End Get
        End Property

#End Region

#Region " Explicit mapping "

        Friend Function Map(ByVal aSource As RndvLp) As LaunchpadDTO
            ' A Nothing entity is not guarded here, so the compiled lambda fails with
            ' NullReferenceException.
            Return RndvLp_DtoCompiled(aSource)
        End Function

        ''' <summary>
        ''' The caller owns the destination and its tracking; the ID is overwritten too, so callers
        ''' updating a row must pass a DTO with the matching ID.
        ''' </summary>
        Friend Sub Map(ByVal source As LaunchpadDTO, ByVal destination As RndvLp)
            If source Is Nothing Then
                Throw New ArgumentNullException("source")
            End If

            If destination Is Nothing Then
                Throw New ArgumentNullException("destination")
            End If

            destination.LP = source.ID
            destination.OWNER = source.Owner
            destination.SHORT_DESC = source.ShortDescription
            destination.TYPE = source.Type
        End Sub

#End Region

    End Class
End Namespace
