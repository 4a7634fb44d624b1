' Access right entry that combines application, feature and topic enum values with an enabled
' flag.
Namespace Model
Public Class FunctionalAccessRight
    Public Property Application As Common.Enums.FunctionalAccessRights.APPLIC
    Public Property Feature As Common.Enums.FunctionalAccessRights.FEATURE
    Public Property Topic As Common.Enums.FunctionalAccessRights.TOPIC
    Public Property IsEnabled As Boolean
End Class
End Namespace
