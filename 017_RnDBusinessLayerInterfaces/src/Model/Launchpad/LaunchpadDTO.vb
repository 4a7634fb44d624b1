' Plain data carriers: a launchpad with its type, optional owner and widgets, and a pair of user
' ID arrays for assigning or unassigning.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace Model.Launchpad
Public Class LaunchpadDTO
    Inherits BaseDTO

    Public Property ID As Decimal
    Public Property ShortDescription As String
    Public Property Type As LaunchpadType
    Public Property Owner As Decimal?
    Public Property Widgets As List(Of WidgetDTO)
    Public Property IsAssigned As Boolean

End Class

Public Class AssignUnassignLpForUsersDTO
    Public Property AssignedUserIds As Decimal()
    Public Property UnassignedUserIds As Decimal()
End Class
End Namespace
