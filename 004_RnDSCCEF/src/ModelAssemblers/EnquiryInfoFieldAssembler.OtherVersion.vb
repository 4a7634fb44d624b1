' Shared helpers that map an enquiry info field row to and from DTOs and stubs. Reading into a DTO
' is handed to the general InfoFieldAssembler, and writing from a stub copies the editable display
' and state properties onto an existing row.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Common.Enums

Namespace ModelAssemblers
Friend Class EnquiryInfoFieldAssembler

  ''' <summary>
  ''' Fills the given DTO in place and returns that same instance.
  ''' </summary>
  Public Shared Function Map(ByVal aEnquiryInfoField As RndvEnIi, ByVal aEnquiryInfoFieldDTO As InfoFieldDTO) As InfoFieldDTO
    InfoFieldAssembler.Map(aEnquiryInfoField, aEnquiryInfoFieldDTO)
    Return aEnquiryInfoFieldDTO
  End Function

  Public Shared Function Map(ByVal aEnquiryInfoField As RndvEnIi) As InfoFieldFullDTO
    Dim lInfoFieldDTO As New InfoFieldFullDTO
    ' The cast holds because the instance passed in was created as InfoFieldFullDTO.
    Return DirectCast(Map(aEnquiryInfoField, lInfoFieldDTO), InfoFieldFullDTO)
  End Function

  Public Shared Sub Map(ByVal aInfoFieldStub As InfoFieldStub, ByVal aEnquiryInfoField As RndvEnIi)
    aEnquiryInfoField.II_SHORT_DESC = aInfoFieldStub.ShortDescription
    aEnquiryInfoField.DSP_TITLE = aInfoFieldStub.Title
    aEnquiryInfoField.DSP_LEN = aInfoFieldStub.Length
    aEnquiryInfoField.DSP_TP = aInfoFieldStub.DisplayType
    aEnquiryInfoField.POS_Y = aInfoFieldStub.PositionY
    aEnquiryInfoField.POS_X = aInfoFieldStub.PositionX
    aEnquiryInfoField.HIDDEN = aInfoFieldStub.Hidden
    aEnquiryInfoField.MANDATORY = aInfoFieldStub.Mandatory
    aEnquiryInfoField.IS_PROTECTED = aInfoFieldStub.Protected
    aEnquiryInfoField.CALC_FORMULA = aInfoFieldStub.CalculationFormula
    aEnquiryInfoField.ACTIVE = aInfoFieldStub.Active
    aEnquiryInfoField.ALLOW_MODIFY = aInfoFieldStub.AllowModify
    aEnquiryInfoField.IDENTIFIER = aInfoFieldStub.Identifier


    ' For Language fields the stored value and formatted value are left untouched; every other
    ' display type takes both from the stub.
    If (aInfoFieldStub.DisplayType <> DisplayType.Language) Then
      aEnquiryInfoField.IIVALUE = aInfoFieldStub.Value
      aEnquiryInfoField.IIVALUEF = aInfoFieldStub.ValueF
    End If

  End Sub

End Class
End Namespace
