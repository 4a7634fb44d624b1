' Converts specification context data both ways between the business-layer DTO and the EF entity,
' copying specification id and version, material, context and the five specification keys field by
' field. The two Map overloads are inverses over these nine values, so a DTO mapped to an entity
' and back keeps all of them.
Imports System.Diagnostics.CodeAnalysis
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Model.EF

Namespace ModelAssembler
Public Class SpecificationContextAssembler
    ''' <summary>
    ''' Builds a new entity on every call; the argument must not be Nothing, since its properties
    ''' are read directly.
    ''' </summary>
    Friend Function Map(ByVal aSpecContext As SpecificationContextDTO) As RndvSpContext

        Return New RndvSpContext With {
            .SP = aSpecContext.SpecificationId,
            .SP_VERSION = aSpecContext.SpecificationVersion,
            .MA = aSpecContext.MaterialId,
            .CONTEXT = aSpecContext.ContextId,
            .SP_KEY1 = aSpecContext.SP_Key1,
            .SP_KEY2 = aSpecContext.SP_Key2,
            .SP_KEY3 = aSpecContext.SP_Key3,
            .SP_KEY4 = aSpecContext.SP_Key4,
            .SP_KEY5 = aSpecContext.SP_Key5
        }
    End Function

    <ExcludeFromCodeCoverage>
    Friend Function Map(ByVal aSpecContextEntity As RndvSpContext) As SpecificationContextDTO

        Return New SpecificationContextDTO With {
            .SpecificationVersion = aSpecContextEntity.SP_VERSION,
            .SpecificationId = aSpecContextEntity.SP,
            .MaterialId = aSpecContextEntity.MA,
            .ContextId = aSpecContextEntity.CONTEXT,
            .SP_Key1 = aSpecContextEntity.SP_KEY1,
            .SP_Key2 = aSpecContextEntity.SP_KEY2,
            .SP_Key3 = aSpecContextEntity.SP_KEY3,
            .SP_Key4 = aSpecContextEntity.SP_KEY4,
            .SP_Key5 = aSpecContextEntity.SP_KEY5
        }


    End Function
End Class
End Namespace
