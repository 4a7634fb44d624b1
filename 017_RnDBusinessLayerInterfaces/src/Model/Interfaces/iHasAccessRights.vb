Imports RnD.Common.Enums

Namespace Model.Interfaces
    ''' <summary>
    ''' For entities which have DataSets AND DataViews/WebPages
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IHasAccessRights
        ''' <summary>
        ''' A single access right value per entity; IHasComputedAllowModify combines it with
        ''' AllowModify.
        ''' </summary>
        Property AccessRight() As AccessRight

    End Interface
End Namespace
