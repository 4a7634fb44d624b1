Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model
''' <summary>
''' Adds the material-specific fields of IMaterialLocationFull to the location header. Every
''' property here implements a member of that interface, so renaming or retyping one means changing
''' the interface as well. The numeric fields and the discontinuation date are nullable, so Nothing
''' means no value was given rather than zero. Flags, indicators and statuses are plain strings, so
''' no set of allowed values is enforced here.
''' </summary>
Public Class MaterialLocationFullDTO
    Inherits LocationHeaderDTO
    Implements IMaterialLocationFull
    ''' <summary>
    ''' BelmeBex Issue UOM of Location Material
    ''' </summary>
    ''' <returns></returns>
    Public Property IssueUOM As String Implements IMaterialLocationFull.IssueUOM
    ''' <summary>
    ''' BelmeBex Parent Scrap Percentage
    ''' </summary>
    ''' <returns></returns>
    Public Property AssemblyScrap As Decimal? Implements IMaterialLocationFull.AssemblyScrap
    ''' <summary>
    ''' BelmeBex Child Scrap Percentage
    ''' </summary>
    ''' <returns></returns>
    Public Property ComponentScrap As Decimal? Implements IMaterialLocationFull.ComponentScrap
    ''' <summary>
    ''' BelmeBex Days OS
    ''' </summary>
    ''' <returns></returns>
    Public Property LeadTimeOffset As Decimal? Implements IMaterialLocationFull.LeadTimeOffset
    ''' <summary>
    ''' BelmeBex Cost Flag
    ''' </summary>
    ''' <returns></returns>
    Public Property RelevencyToCosting As String Implements IMaterialLocationFull.RelevencyToCosting
    ''' <summary>
    ''' BelmeBex Bulk Material
    ''' </summary>
    ''' <returns></returns>
    Public Property BulkMaterial As String Implements IMaterialLocationFull.BulkMaterial
    ''' <summary>
    ''' BelmeBex Stock Category
    ''' </summary>
    ''' <returns></returns>
    Public Property ItemCategory As String Implements IMaterialLocationFull.ItemCategory
    ''' <summary>
    ''' BelmeBex Child Issue Location
    ''' </summary>
    ''' <returns></returns>
    Public Property IssueLocation As String Implements IMaterialLocationFull.IssueLocation
    ''' <summary>
    ''' BelmeBex Discontinuation Indicator
    ''' </summary>
    ''' <returns></returns>
    Public Property DiscontinuationIndicator As String Implements IMaterialLocationFull.DiscontinuationIndicator
    ''' <summary>
    ''' BelmeBex Discontinuation Date
    ''' </summary>
    ''' <returns></returns>
    Public Property DiscontinuationDate As DateTimeOffset? Implements IMaterialLocationFull.DiscontinuationDate
    ''' <summary>
    ''' BelmeBex Operational Step
    ''' </summary>
    ''' <returns></returns>
    Public Property OperationalStep As Decimal? Implements IMaterialLocationFull.OperationalStep
    ''' <summary>
    ''' BelmeBex Component Scrap Synchronisation
    ''' </summary>
    ''' <returns></returns>
    Public Property ComponentScrapSync As String Implements IMaterialLocationFull.ComponentScrapSync
    ''' <summary>
    ''' BelmeBex Actual Status
    ''' </summary>
    ''' <returns></returns>
    Public Property ActualStatus As String Implements IMaterialLocationFull.ActualStatus
    ''' <summary>
    ''' BelmeBex Planned Status
    ''' </summary>
    ''' <returns></returns>
    Public Property PlannedStatus As String Implements IMaterialLocationFull.PlannedStatus

End Class
End Namespace
