Imports RnD.BusinessLayer.Interfaces.Model

Namespace Equipment
    ''' <summary>
    ''' Equipment list queries. The paged GetHeaders overload and GetHeadersForOpenWizard return an
    ''' ODataWrapper, while the parameterless ones return IQueryable, so callers can add filtering,
    ''' ordering or paging before enumeration.
    ''' </summary>
    Public Interface IEquipments

        ''' <summary>
        ''' Returns all Equipments
        ''' </summary>
        Function GetHeaders() As IQueryable(Of EquipmentFullDto)

        ''' <summary>
        ''' Returns all equipment attributes
        ''' </summary>
        Function GetHeadersAttributes() As IQueryable(Of EquipmentFullDTO)

        ''' <summary>
        ''' Queries equipment headers using the filter data selected by the user
        ''' </summary>
        Function GetHeaders(
                           ByVal aTaskFilters As List(Of TaskFilterDTO),
                           ByVal aOrderBy As String,
                           ByVal aSkip As Integer,
                           ByVal aTake As Integer) As ODataWrapper(Of EquipmentHeaderDTO)

        ''' <summary>
        ''' Gets the number of equipment that fits the filter
        ''' </summary>
        ''' <param name="aTaskFilterDTOs">The filter data selected by the user</param>
        ''' <param name="aOrderBy">The sort data selected by the user</param>
        ''' <param name="aFilterExpression">The expression of odata of filtering</param>
        ''' <returns>The count of the resulted equipment headers</returns>
        Function GetCount(
                            ByVal aTaskFilterDTOs As List(Of TaskFilterDTO),
                            ByVal aOrderBy As String,
                         Optional aFilterExpression As String = Nothing) As Integer

        ''' <summary>
        ''' Queries equipment headers for OpenWizard 
        ''' </summary>
        Function GetHeadersForOpenWizard(
                                         ByVal aTaskFilters As List(Of TaskFilterDTO),
                                         ByVal aOrderBy As String,
                                         ByVal aSkip As Integer,
                                         ByVal aTake As Integer,
                               Optional ByVal aScannedElements As Decimal() = Nothing,
                               Optional ByVal aFilterExpression As String = Nothing) As ODataWrapper(Of EquipmentFullDTO)

    End Interface
End Namespace
