Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Request

    ''' <summary>
    ''' The calculation formulas of a request's info fields (RndvRqIiFormula): taken over from the
    ''' info profile's info field (RndvIpIeFormula) when the field is created, read for the field, and
    ''' copied with the field to another request. The operational sibling of InfoProfileInfoFieldFormulas.
    ''' </summary>
    Public Class RequestInfoFieldFormulas
        Inherits BusinessObject

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Each formula of the profile's field gets a new id on the request's field.
        ''' </summary>
        Friend Sub CreateInfoFieldFormulas(aInfoProfileInfoField As RndvIpIe, aRequestInfoField As RndvRqIi)
            Dim lFormulas = Session.Context.RndvIpIeFormula.Where(Function(x) x.IP = aInfoProfileInfoField.IP AndAlso x.IP_VERSION = aInfoProfileInfoField.VERSION AndAlso
                                                                      x.IE = aInfoProfileInfoField.IE AndAlso x.IE_SEQ = aInfoProfileInfoField.SEQ).ToList()
            For Each lFormula In lFormulas
                Session.Context.RndvRqIiFormula.AddFast(Session.Context, New RndvRqIiFormula With {
                    .ID = SequenceGenerator.GetSequence(Of RndvRqIiFormula)(),
                    .RQ = aRequestInfoField.RQ,
                    .IC = aRequestInfoField.IC,
                    .ICNODE = aRequestInfoField.ICNODE,
                    .IINODE = aRequestInfoField.IINODE,
                    .IDENTIFIER = lFormula.IDENTIFIER,
                    .CALC_FORMULA = lFormula.CALC_FORMULA})
            Next
        End Sub

        ''' <summary>
        ''' The formulas of one info field of a request (ParentId is the request).
        ''' </summary>
        Friend Function GetAll(aInfoField As InfoFieldDTO) As IEnumerable(Of CalculationFormulaDTO)
            Return Session.Context.RndvRqIiFormula.Where(Function(x) x.RQ = aInfoField.ParentId.Value AndAlso x.IC = aInfoField.InfoCard.Value AndAlso
                                                             x.ICNODE = aInfoField.InfoCardNodeNumber.Value AndAlso x.IINODE = aInfoField.InfoFieldNodeNumber.Value).
                Select(Function(x) New CalculationFormulaDTO With {.ID = x.ID, .Identifier = x.IDENTIFIER, .CalculationFormula = x.CALC_FORMULA}).ToList()
        End Function

        ''' <summary>
        ''' A copy of the formula, under a new id, on the same info field of another request.
        ''' </summary>
        Friend Sub CopyCalculationFormula(aFormula As RndvRqIiFormula, aDestinationRequestId As Decimal)
            Session.Context.RndvRqIiFormula.AddFast(Session.Context, New RndvRqIiFormula With {
                .ID = SequenceGenerator.GetSequence(Of RndvRqIiFormula)(),
                .RQ = aDestinationRequestId,
                .IC = aFormula.IC,
                .ICNODE = aFormula.ICNODE,
                .IINODE = aFormula.IINODE,
                .IDENTIFIER = aFormula.IDENTIFIER,
                .CALC_FORMULA = aFormula.CALC_FORMULA})
        End Sub

    End Class

End Namespace
