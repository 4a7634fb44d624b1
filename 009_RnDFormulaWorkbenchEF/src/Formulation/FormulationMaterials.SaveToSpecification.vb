' Exports a formulation material into its specification. When the requested specification version
' is not open for change, the material is moved to the highest modifiable version of the same
' specification, or to a newly created one. The bill of materials, parameters, attributes and
' components are then written in that order. Any failure, including a missing specification, is
' logged and returned as False.
#Region " Imports "

Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Common.Attributes.Licenses
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utils
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports LorriVio.Logger

#End Region

Namespace Formulation

    Partial Public Class FormulationMaterials
        Inherits FWBBusinessObject
        Implements IFormulationMaterials

#Region " Properties "

#End Region

#Region " Constructors "

#End Region

#Region " Public Methods "

#End Region

#Region " IFormulationMaterials Implementation "

#Region " Export To Specification "

        <LoggedFunction>
        Public Function SaveToSpecification(aMaterial As FormulationMaterialDTO, aFormulationHeader As FormulationBomHeaderDTO) As Boolean Implements IFormulationMaterials.SaveToSpecification

            Try
                Dim dbSpec = Session.Context.RndvSp.FindFast(Session.Context, aMaterial.Specification, aMaterial.SpecificationVersion)

                If dbSpec Is Nothing Then
                    ' This exception is caught by the handler below, so a missing specification
                    ' ends as a logged False rather than reaching the caller.
                    Throw New BusinessException(GetTranslatedException("SpecificationNotFound"))
                End If

                ' A version that passes this test is written in place even though its flag is not
                ' CurrentVersion.
                Dim CanModifyVersion = dbSpec.SS = 1000000 AndAlso dbSpec.ALLOW_MODIFY = AllowModify.FullSpecType

                If dbSpec.ALLOW_MODIFY <> AllowModify.CurrentVersion Then

                    If Not CanModifyVersion Then

                        Dim modifiableSpecs = From sp In Session.Context.RndvSp
                                              Where sp.SP = aMaterial.Specification AndAlso sp.ALLOW_MODIFY = AllowModify.CurrentVersion

                        ' The cast to Decimal? makes FirstOrDefault return Nothing when no version
                        ' qualifies, instead of 0, so HasValue can tell "none" apart from a real
                        ' version.
                        Dim dbMaxVersion = (
                                From spec In modifiableSpecs
                                Select spec_version = CType(spec.SP_VERSION, Decimal?)
                                Order By spec_version Descending
                            ).FirstOrDefault

                        Dim newSpecVersion As Decimal

                        If dbMaxVersion.HasValue Then
                            newSpecVersion = dbMaxVersion.Value
                        Else
                            ' No modifiable version exists, so a new one is created from the
                            ' requested version and its number is used.
                            newSpecVersion = Specification.CreateNewVersion(aMaterial.Specification, aMaterial.SpecificationVersion).Version
                        End If

                        ' Overwriting the caller's DTO makes the four saves below target the
                        ' chosen version, and the caller sees the new version too.
                        aMaterial.SpecificationVersion = newSpecVersion

                    End If
                End If

                SaveToSpecificationBillOfMaterial(aMaterial, aFormulationHeader)
                SaveToSpecificationParameters(aMaterial)
                SaveToSpecificationAttributes(aMaterial)
                SaveToSpecificationComponents(aMaterial)

                SaveToSpecification = True
            Catch ex As Exception
                Log.Error("Save to Specification failed: ", ex)
                SaveToSpecification = False
            End Try

        End Function

#End Region

#End Region

    End Class

End Namespace
