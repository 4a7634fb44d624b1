' Declares the enquiry info-card services: loading an enquiry's cards lazily or completely, and
' reading or saving the fields of one card, addressed by card id and node number.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace SCC.Enquiry

  Public Interface IEnquiryInfoCards

    Function GetLazy(ByVal aEnquiry As Decimal?) As IQueryable(Of InfoCardFullDTO)

    Function GetAll(ByVal aEnquiryId As Decimal?) As IQueryable(Of InfoCardFullDTO)

    Function GetInfoFieldsOfInfoCard(ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal, ByVal aEnquiryId As Decimal) As IEnumerable(Of InfoFieldDTO)

    Function UpdateInfoFields(ByVal aInfoFields As List(Of InfoFieldDTO), ByVal aInfoCardId As Decimal, ByVal aInfoCardNode As Decimal, ByVal aEnquiryId As Decimal) As List(Of InfoFieldDTO)

  End Interface

End Namespace
