' Adds a plant list to an expression that projects an EF specification row into a
' SpecificationFullDTO. The method builds a second projection that reads the location links of the
' row's context material, keeps those whose location type equals a fixed value, orders them by
' location ID and maps each one to a LocationHeaderDTO. It then merges that projection into the
' caller's expression with CombineExpressions.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports System.Linq.Expressions
Imports RnD.Common.Contracts
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Common
Imports System.Data.Entity
Imports RnD.Common
Imports RnD.Common.Messages
Imports System.Data.Entity.Infrastructure
Imports System.Data.Common
Imports LorriVio.Logger
Imports DeepCloner
Imports RnD.Common.Contracts.Helpers
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Helpers
Imports System.Data.Objects.SqlClient
Imports RnD.BusinessLayer.Interfaces.Belmebex.Products
Imports RnD.BusinessLayer.Interfaces.Belmebex.Economics
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Specification
    Partial Public Class Specification
        Inherits BusinessObject
        Implements ISpecification

#Region "Mapping"

        ''' <summary>
        ''' ByRef lets the caller's own variable receive the combined expression, so the result
        ''' needs no return value.
        ''' </summary>
        Private Sub MapPlantsFromLayout(ByRef requestMapping As Expression(Of Func(Of Model.EF.RndvSp, SpecificationFullDTO)))
            ' This is kept as an expression tree rather than a delegate, so the plant query stays
            ' part of the one projection instead of running as separate code; it fills only
            ' Plants.
            Dim nextMapping As Expression(Of Func(Of Model.EF.RndvSp, SpecificationFullDTO)) =
                    Function(aSource) New SpecificationFullDTO With
                                       {
                                          .Plants = From au In aSource.RndvSpContext.RndvMaterial.RndvMaterialLo
                                                    Where au.RndvLo.LO_TYPE = 1000000D
                                                    Order By au.LO
                                                    Select New LocationHeaderDTO With {.ID = au.LO, .Description = au.RndvLo.DESCRIPTION, .ShortDescription = au.RndvLo.SHORT_DESC, .LocationType = au.RndvLo.LO_TYPE}
                                       }
            ' The merged result overwrites requestMapping, so the caller must pass in the mapping
            ' built so far, not a copy.
            requestMapping = BusinessLayer.EF.ExtensionMethods.ExtensionMethods.CombineExpressions(requestMapping, nextMapping)
        End Sub

#End Region

    End Class
End Namespace
