Imports System.Data.Entity
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF

Public Class LayoutForTaskPreferenceDTO
    Public Property ID As Decimal
    Public Property ShortDescription As String
End Class

Public Class LayoutProvider
    Implements ILayoutProvider

    ''' <summary>
    ''' Every call filters this sequence afresh.
    ''' </summary>
    Private mLayouts As IQueryable(Of RndvLy)

    ''' <summary>
    ''' Initializes a new instance of the <see cref="LayoutProvider" /> class.
    ''' </summary>
    Public Sub New(ByVal aLayouts As IQueryable(Of RndvLy))
        mLayouts = aLayouts
    End Sub

    ''' <summary>
    ''' Gets all layouts of a specific type.
    ''' </summary>
    ''' <param name="aLayoutType">Type of the layout.</param>
    ''' <returns>List of layout information for a given layout type.</returns>
    Public Function GetLayoutsByType(ByVal aLayoutType As Enums.LayoutType) As IEnumerable(Of LayoutForTaskPreferenceDTO) Implements ILayoutProvider.GetLayoutsByType

        ' The query is deferred: nothing is read until the caller enumerates the result, and each
        ' enumeration queries again. Only rows with ACTIVE = 1 are returned, and any other ACTIVE
        ' value is left out.
        Return mLayouts.
                Where(Function(layout) layout.LY_TP = aLayoutType And layout.ACTIVE = NullableBool.True).
                Select(Function(layout) New LayoutForTaskPreferenceDTO With {.ID = layout.LY,
                                                                             .ShortDescription = layout.SHORT_DESC})

    End Function

End Class
