Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums

Namespace Layout

    ''' <summary>
    ''' Service contract for reading, editing and versioning a single layout. Layouts are addressed
    ''' by id plus version. CreateNewVersion produces a new version and also makes the previously
    ''' active one inactive.
    ''' </summary>
    Public Interface ILayout

#Region "Methods"

        ''' <summary>
        ''' Creates a new, empty layout
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function CreateLayout() As LayoutHeaderDTO

        ''' <summary>
        ''' Gets the layout, identified by the given layout type and version
        ''' </summary>
        ''' <param name="aLayoutTypeId"></param>
        ''' <param name="aLayoutTypeVersion"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetFull(ByVal aLayoutTypeId As Decimal, aLayoutTypeVersion As Decimal) As LayoutFullDTO

        ''' <summary>
        ''' returns list of short descriptions for LayoutId passed
        ''' </summary>
        ''' <param name="aLayoutType"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetHeaderLayout(ByVal aLayoutType As Global.RnD.Common.Enums.LayoutType, aLayout As Decimal) As List(Of String)

        ''' <summary>
        ''' Gets the short description of the layout data fields that are shown in the header
        ''' </summary>
        ''' <param name="aTask"></param>
        ''' <param name="aLayoutPreference">Task entity type(usually requestentity)</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetHeaderLayout(aTask As ITaskDetails, aLayoutPreference As Global.RnD.Common.Enums.Preferences) As List(Of Tuple(Of String, String, String))

        ''' <summary>
        ''' Returns the active layout for the given id
        ''' </summary>
        ''' <param name="aId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetActiveLayout(ByVal aId As Decimal) As LayoutHeaderDTO

        ''' <summary>
        ''' Returns a list of layout details for the given layout
        ''' </summary>
        ''' <param name="aId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetLayoutDetailsBasedOnId(ByVal aId As Decimal) As List(Of LayoutDetailDTO)

        ''' <summary>
        ''' Returns one width figure for the layout identified by type id and version, as a Decimal
        ''' like the other layout keys.
        ''' </summary>
        Function GetBomHeaderLayoutWidth(ByVal aLayoutTypeId As Decimal, aLayoutTypeVersion As Decimal) As Decimal

        ''' <summary>
        ''' Gives the same kind of details as GetBomHeaderLayoutDetails, but locates the layout by
        ''' id alone instead of id and version.
        ''' </summary>
        Function GetBomHeaderLayoutDetailsBasedOnId(aId As Decimal) As List(Of BomHeaderLayoutDetailDTO)

        ''' <summary>
        ''' This function returns a  list of layout details filtered by longText for given Layout type
        ''' </summary>
        ''' <param name="aShortDescription">ShortDescription Id used for filtering</param>
        ''' <param name="aType">aType is layout Type to filter layout Details.</param>
        ''' <returns>list of layout details </returns>
        ''' <remarks>List of layout details of respective layout type.</remarks>
        Function GetLayoutDetailsByShortDescription(ByVal aShortDescription As String, ByVal aType As LayoutType) As IQueryable(Of LayoutDetailDTO)

        ''' <summary>
        ''' These overloads differ only in the second argument: a short description string or a task
        ''' id. Both return IQueryable, so callers can compose further filtering before the query
        ''' runs.
        ''' </summary>
        Function GetLayoutDetailsForTaskType(ByVal aType As String, ByVal aShortDescription As String, ByVal aPreference As String) As IQueryable(Of LayoutDetailDTO)
        ''' <summary>
        ''' The task id variant finds the layout details for that specific task rather than by short
        ''' description.
        ''' </summary>
        Function GetLayoutDetailsForTaskType(ByVal aType As String, ByVal aTaskId As Decimal, ByVal aPreference As String) As IQueryable(Of LayoutDetailDTO)

        ''' <summary>
        ''' returns type of layout and layoutid for a given tasktype assuming (in : RequestTemplate, out : LayoutTypeId is requestlayout
        ''' </summary>
        ''' <param name="aTaskType">Determines layout information associated with the task type : e.g. RequestEntity</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetLayoutPreferenceConfiguration(ByVal aTaskType As String) As LayoutPreferenceConfigurationDTO

        ''' <summary>
        ''' Gets the layoutheader stored in the preferences, given the PreferenceGroupType and Preference
        ''' </summary>
        ''' <param name="aType"></param>
        ''' <param name="aShortDescription"></param>
        ''' <param name="aPreference"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetLayoutForTaskType(aType As String, aShortDescription As String, aPreference As String) As LayoutHeaderDTO

        ''' <summary>
        ''' Gets the id of the layout stored in the preferences, given the PreferenceGroupType and Preference
        ''' </summary>
        Function GetLayoutIdForTaskType(aType As String, aShortDescription As String, aPreference As String) As Decimal

        ''' <summary>
        ''' Gets the layout defined in the preferences, given the PreferenceGroup and Preference
        ''' </summary>
        ''' <param name="aPrefType"></param>
        ''' <param name="aPreference"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetLayoutDefinitionFromPreference(aPrefType As String, aPreference As String) As LayoutHeaderDTO

        ''' <summary>
        ''' Gets the layout details for the layout defined in the preferences, given the PreferenceGroup and Preference
        ''' </summary>
        ''' <param name="aPrefType"></param>
        ''' <param name="aPreference"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetLayoutDetailsFromPreference(aPrefType As String, aPreference As String) As IQueryable(Of LayoutDetailDTO)

        ''' <summary>
        ''' Gets the layout items in the given layout
        ''' </summary>
        ''' <param name="aID"></param>
        ''' <param name="aType"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetLayoutDetails(ByVal aID As Decimal, ByVal aType As LayoutType) As IQueryable(Of LayoutDetailDTO)

        ''' <summary>
        ''' Unlike the overload taking a LayoutType, this one is keyed by id and version and returns
        ''' a List rather than a deferred query.
        ''' </summary>
        Function GetLayoutDetails(ByVal aId As Decimal, aVersion As Decimal) As List(Of LayoutDetailDTO)

        ''' <summary>
        ''' Version-specific counterpart of GetBomHeaderLayoutDetailsBasedOnId.
        ''' </summary>
        Function GetBomHeaderLayoutDetails(ByVal aId As Decimal, aVersion As Decimal) As List(Of BomHeaderLayoutDetailDTO)

        ''' <summary>
        ''' Receives the edited layout together with the state it was loaded from; both are needed
        ''' to determine what changed.
        ''' </summary>
        Sub UpdateLayout(aNewLayout As LayoutFullDTO, aOldLayout As LayoutFullDTO)

        ''' <summary>
        ''' returns layout with a certain id and version with editable = True
        ''' </summary>
        ''' <param name="aId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEditableVersion(aId As Decimal?) As LayoutHeaderDTO

        ''' <summary>
        ''' Clones the given version (or creates a new empty configuration when aVersion is empty),
        ''' and assigns the clone a new version. Furthermore, the previous active layout configuration is made inactive
        ''' </summary>
        ''' <param name="aLayoutId"></param>
        ''' <param name="aLayoutVersion"></param>
        ''' <returns></returns>
        Function CreateNewVersion(aLayoutId As Decimal?, aLayoutVersion As Decimal?) As LayoutFullDTO

#End Region

    End Interface

End Namespace
