Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Specification

    ''' <summary>
    ''' The calculation formulas of a specification's info fields (RndvSpIiFormula): taken over from
    ''' the info profile's info field (RndvIpIeFormula) when the field is created, and read for the
    ''' field. The specification sibling of 016's RequestInfoFieldFormulas.
    ''' </summary>
    Public Class SpecificationInfoFieldFormulas
        Inherits BusinessObject

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Each formula of the profile's field gets a new id on the specification's field.
        ''' </summary>
        Friend Sub CreateInfoFieldFormulas(aInfoProfileInfoField As RndvIpIe, aSpecificationInfoField As RndvSpIi)
            Dim lFormulas = Session.Context.RndvIpIeFormula.Where(Function(x) x.IP = aInfoProfileInfoField.IP AndAlso x.IP_VERSION = aInfoProfileInfoField.VERSION AndAlso
                                                                      x.IE = aInfoProfileInfoField.IE AndAlso x.IE_SEQ = aInfoProfileInfoField.SEQ).ToList()
            For Each lFormula In lFormulas
                Session.Context.RndvSpIiFormula.AddFast(Session.Context, New RndvSpIiFormula With {
                    .ID = SequenceGenerator.GetSequence(Of RndvSpIiFormula)(),
                    .SP = aSpecificationInfoField.SP,
                    .SP_VERSION = aSpecificationInfoField.SP_VERSION,
                    .IC = aSpecificationInfoField.IC,
                    .ICNODE = aSpecificationInfoField.ICNODE,
                    .IINODE = aSpecificationInfoField.IINODE,
                    .IDENTIFIER = lFormula.IDENTIFIER,
                    .CALC_FORMULA = lFormula.CALC_FORMULA})
            Next
        End Sub

        ''' <summary>
        ''' The formulas of one info field of a specification (ParentId and ParentVersion are the
        ''' specification's).
        ''' </summary>
        Friend Function GetAll(aInfoField As InfoFieldDTO) As IEnumerable(Of CalculationFormulaDTO)
            Return Session.Context.RndvSpIiFormula.Where(Function(x) x.SP = aInfoField.ParentId.Value AndAlso x.SP_VERSION = aInfoField.ParentVersion.Value AndAlso
                                                             x.IC = aInfoField.InfoCard.Value AndAlso x.ICNODE = aInfoField.InfoCardNodeNumber.Value AndAlso
                                                             x.IINODE = aInfoField.InfoFieldNodeNumber.Value).
                Select(Function(x) New CalculationFormulaDTO With {.ID = x.ID, .Identifier = x.IDENTIFIER, .CalculationFormula = x.CALC_FORMULA}).ToList()
        End Function

    End Class

End Namespace
