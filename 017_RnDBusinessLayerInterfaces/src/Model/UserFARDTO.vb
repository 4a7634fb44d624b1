Imports RnD.Common.Enums.FunctionalAccessRights

Namespace Model

''' <summary>
''' DTO class to be used by UI. Similar to UserFARLIST
''' </summary>
Public Class UserFarDTO
    Public Property Application As APPLIC
    Public Property Feature As FEATURE
    Public Property Topic As TOPIC
    ''' <summary>
    ''' IsEnabled stays False until it is explicitly set.
    ''' </summary>
    Public Property IsEnabled As Boolean
End Class
End Namespace
