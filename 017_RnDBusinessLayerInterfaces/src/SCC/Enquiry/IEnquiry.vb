' Declares the enquiry services: paged header lists with an optional count, single enquiries as
' header, full or lazy, their info cards and fields, creation, counting and saving. It also
' inherits the info card assign and remove operations from InfoCard.IAssignRemoveInfoCard.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.SCC.Model

Namespace SCC.Enquiry
  Public Interface IEnquiry
    Inherits InfoCard.IAssignRemoveInfoCard

    ''' <summary>
    ''' aIncludeCount defaults to False; callers wanting a total pass True or call GetCount.
    ''' </summary>
    Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer, Optional aIncludeCount As Boolean = False) As ODataWrapper(Of EnquiryHeaderDTO)

    Function GetHeader(ByVal aEnquiryId As Decimal) As EnquiryHeaderDTO

    Function GetFull(ByVal aEnquiryId As Decimal) As EnquiryFullDTO

    Function GetLazy(ByVal aEnquiryId As Decimal) As EnquiryFullDTO

    Function GetEnquiryInfoCardsLazy(ByVal aEnquiryId As Decimal) As IQueryable(Of InfoCardFullDTO)

    Function GetEnquiryInfoFieldsLazy(ByVal aEnquiryId As Decimal, ByVal aInfoCardNodeNumber As Decimal) As IQueryable(Of InfoFieldFullDTO)

    Function Create(ByVal aFrameObject As CreateEnquiryDTO) As EnquiryFullDTO

    Function GetCount(ByVal aTaskFilterDtos As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aScannedElements As Decimal()) As Integer

    Sub Update(ByVal aNewEnquiry As EnquiryFullDTO, ByVal aOldEnquiry As EnquiryFullDTO)

  End Interface
End Namespace
