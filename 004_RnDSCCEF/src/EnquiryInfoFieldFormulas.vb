Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

''' <summary>
''' The calculation formulas of an enquiry's info fields (RndvEnIiFormula), read for the field. The
''' enquiry sibling of 016's InfoProfileInfoFieldFormulas and RequestInfoFieldFormulas.
''' </summary>
Public Class EnquiryInfoFieldFormulas
    Inherits BusinessObject

    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' The formulas of one info field of an enquiry (ParentId is the enquiry).
    ''' </summary>
    Friend Function GetAll(aInfoField As InfoFieldDTO) As IEnumerable(Of CalculationFormulaDTO)
        Return Session.Context.RndvEnIiFormula.Where(Function(x) x.EN = aInfoField.ParentId.Value AndAlso x.IC = aInfoField.InfoCard.Value AndAlso
                                                         x.ICNODE = aInfoField.InfoCardNodeNumber.Value AndAlso x.IINODE = aInfoField.InfoFieldNodeNumber.Value).
            Select(Function(x) New CalculationFormulaDTO With {.ID = x.ID, .Identifier = x.IDENTIFIER, .CalculationFormula = x.CALC_FORMULA}).ToList()
    End Function

End Class
