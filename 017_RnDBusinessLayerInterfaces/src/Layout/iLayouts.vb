Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums

Namespace Layout
    ''' <summary>
    ''' Service contract for querying layouts across types: headers, details by type, and the
    ''' property metadata each layout type may show. Most results are IQueryable, so callers can add
    ''' filtering and paging before the query executes.
    ''' </summary>
    Public Interface ILayouts

#Region "Methods"

        ''' <summary>
        ''' Gets list of Layout items from different layouts
        ''' </summary>
        ''' <param name="aLayoutType"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetLayoutDetailsByType(aLayoutType As LayoutType) As System.Linq.IQueryable(Of LayoutDetailDTO)

        ''' <summary>
        ''' Returns a list of headers. Result should be filtered on aShortDescriptionFilter and paged with skip and take
        ''' </summary>
        ''' <param name="aShortDescriptionFilter"></param>
        ''' <param name="aLayoutTypes"></param>
        ''' <param name="aSkip"></param>
        ''' <param name="aTake"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetHeaders(aShortDescriptionFilter As String, aLayoutTypes As List(Of LayoutType), aSkip As Integer, aTake As Integer, Optional aActivesOnly As Boolean = False) As IQueryable(Of LayoutHeaderDTO)

        ''' <summary>Returns a list of headers, which don't have a Plate layout type</summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetHeaders() As IQueryable(Of LayoutHeaderDTO)

        ''' <summary>
        ''' Returns all layouts. Returns only active configurations if aActivesOnly is true
        ''' </summary>
        ''' <param name="aType">Layout type</param>
        ''' <param name="aActivesOnly"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetLayouts(Optional aType As LayoutType = Nothing, Optional aActivesOnly As Boolean = False) As IQueryable(Of LayoutHeaderDTO)

        ''' <summary>Returns all  PlateTypeLayouts by plate Layout preference </summary>
        ''' <param name="aPref">Layoutpreference of layout type Plate</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetPlateTypeLayoutsByPref(aPref As String) As IEnumerable(Of LayoutHeaderDTO)

        ''' <summary>
        ''' Gets the layout, identified by the given layout type and version
        ''' </summary>
        ''' <param name="aLayoutTypeId"></param>
        ''' <param name="aLayoutTypeVersion"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetFull(ByVal aLayoutTypeId As Decimal, aLayoutTypeVersion As Decimal) As LayoutFullDTO

        ''' <summary>
        ''' Returns the configuration parameters given a layout type
        ''' </summary>
        ''' <param name="aLayoutType"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetLayoutTypeConfiguration(aLayoutType As Enums.LayoutType) As LayoutConfigurationDTO

        ''' <summary>
        ''' Returns the sample properties that may be shown in the given layout type.
        ''' </summary>
        ''' <returns></returns>
        Function GetSamplePropertiesForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO)

        ''' <summary>
        ''' Returns the method properties that may be shown in the given layout type.
        ''' </summary>
        ''' <returns></returns>
        Function GetMethodPropertiesForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO)

        ''' <summary>
        ''' Returns the dynamic attributes a layout of the given type may show, in the same metadata
        ''' form as the other per-type getters.
        ''' </summary>
        Function GetDynamicAttributesForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO)

        ''' <summary>
        ''' Returns the specset properties that may be shown in the given layout type.
        ''' </summary>
        ''' <returns></returns>
        Function GetSpecSetsForLayoutType(aLayoutType As LayoutType, aSpecSetType As SpecSetType) As IQueryable(Of PropertyMetadataDTO)

        ''' <summary>
        ''' Returns the attributes properties that may be shown in the given layout type.
        ''' </summary>
        ''' <returns></returns>
        Function GetAttributesForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO)

        ''' <summary>
        ''' Returns the location properties that may be shown in the given layout type.
        ''' </summary>
        ''' <returns></returns>
        Function GetLocationsForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO)

        ''' <summary>
        ''' Returns the plant properties that may be shown in the given layout type.
        ''' </summary>
        ''' <returns></returns>
        Function GetPlantsForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO)

        ''' <summary>
        ''' Returns all method for the given layout type.
        ''' </summary>
        ''' <returns></returns>
        Function GetMethodCellsForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO)

        ''' <summary>
        ''' Returns the info field properties that may be shown in the given layout type.
        ''' </summary>
        ''' <returns></returns>
        Function GetInfoFieldsForLayoutType(aLayoutType As LayoutType) As IQueryable(Of InfoFieldMetadataDTO)

        ''' <summary>
        ''' Returns the button properties that may be shown in the given layout type.
        ''' </summary>
        ''' <returns></returns>
        Function GetButtonsForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO)

        ''' <summary>
        ''' Returns the list of Layout types
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetLayoutTypes() As IQueryable(Of LayoutTypeDTO)

        ''' <summary>
        ''' Returns the material properties that may be shown in the given layout type.
        ''' </summary>
        ''' <returns></returns>
        Function GetMaterialPropertiesForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO)

        ''' <summary>
        ''' Returns the material attributes that may be shown in the given layout type.
        ''' </summary>
        ''' <returns></returns>
        Function GetMaterialAttributesForLayoutType(aLayoutType As LayoutType) As IQueryable(Of PropertyMetadataDTO)

#End Region

    End Interface
End Namespace
