''' <summary>
''' Holds one preference row: name, value, applicable object, category and description.
''' </summary>
Public Class OverruledPreference
    Public Property PREF_NAME As String
    Public Property PREF_VALUE As String
    Public Property APPLICABLE_OBJ As String
    Public Property CATEGORY As String
    Public Property DESCRIPTION As String
End Class
