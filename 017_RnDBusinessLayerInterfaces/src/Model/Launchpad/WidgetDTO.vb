Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model.Launchpad
''' <summary>
''' One dashboard tile: display text, behaviour, licensing and grid placement.
''' </summary>
Public Class WidgetDTO
    Inherits BaseDTO

    ''' <summary>
    ''' Widget identifier
    ''' </summary>
    ''' <remarks>
    ''' ID is numeric Unique name as relationship to Stand-Alone Tasks have
    ''' </remarks>
    Public Property ID As Decimal

    ''' <summary>
    ''' Title or Header to be displayed on dashboard
    ''' </summary>
    Public Property Title As String

    ''' <summary>
    ''' Description to be displayed to help tile find more detailed information
    ''' </summary>
    Public Property Description As String

    ''' <summary>
    ''' Widget Type - Present different versions of Widget
    ''' </summary>
    ''' <remarks>
    ''' As its possible have different forms of displaying any Widget or Tile.
    ''' In some occasion (at least in desktop version) we need tile in small
    ''' become more important as it been in the large tile.
    ''' 
    ''' User shall be able specify preferred size for each Widget. 
    ''' After selecting Size it checked that current Widget support this size.
    ''' If yes - renderer should bring to the dashboard this Widget in this specific size.
    ''' 
    ''' Form factors need change - renderer update.
    ''' </remarks>
    Public Property Type As WidgetType

    ''' <summary>
    ''' Especially important now where activity stream has become a tool for communication for what has
    ''' happened outside by societies, healthcare, insurance companies, etc.
    ''' </summary>
    ''' <remarks>
    ''' By identifying a widget as an Informational Widget, the dashboard designer knows that this
    ''' particular widget should not take any Action.
    ''' Widget Category should help drive what actions should be taken when clicked.
    ''' This is a system defined list.
    ''' </remarks>
    Public Property Category As WidgetCategory

    ''' <summary>
    ''' Most likely Widget would be something you can do something with.
    ''' </summary>
    ''' <remarks>
    ''' By identifying a widget as either:
    '''     Alert - Taking the user to a list of items that require attention
    '''     Object (defaulted) - Takes You to an Object Details
    '''     Action - Kick off an Action including navigating to URL 
    '''     Search - Open Seacrh with possible parameters content
    '''     Task Create - Open Task Creation Worklflow direct (dialog) 
    ''' </remarks>
    Public Property Action As WidgetAction

    ''' <summary>
    ''' Image or Icon file to be shown on Widget
    ''' </summary>
    Public Property Icon As String

    ''' <summary>
    ''' If Action is TaskCreate it is possible request
    ''' </summary>
    Public Property TaskType As String

    ''' <summary>
    ''' URL string (external/internal) where Widget can redirect user
    ''' </summary>
    Public Property Url As String

    ''' <summary>
    ''' A new instance starts with Enabled set to False.
    ''' </summary>
    Public Property Enabled As Boolean
    Public Property CreatedBy As Decimal?

    ''' <summary>
    ''' Is widget allows notifications on related items
    ''' </summary>
    Public Property AllowNotifications As NullableBool?

    Public Property Applic As String
    Public Property Feature As String
    Public Property Topic As String
    Public Property License As LicenseType
    ''' <summary>
    ''' A string here, not the ObjectType enum used by the versioned DTOs.
    ''' </summary>
    Public Property ObjectType As String
    ''' <summary>
    ''' Explicitly initialised to ThreeState.Default; the other properties keep their type defaults.
    ''' </summary>
    Public Property IsPersonal As ThreeState = ThreeState.Default
    ''' <summary>
    ''' Nullable, unlike the non-nullable ID above.
    ''' </summary>
    Public Property UniqueId As Decimal?

    ''' <summary>
    ''' Nothing means no span was stored, which differs from a span of 0.
    ''' </summary>
    Public Property ColumnSpan As Integer?
    Public Property RowSpan As Integer?

    ''' <summary>
    ''' Nothing means no position was stored, which differs from position 0.
    ''' </summary>
    Public Property PositionX As Integer?
    Public Property PositionY As Integer?

End Class
End Namespace
