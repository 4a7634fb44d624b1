''' <summary>
''' Object mapped to a table valued function with TVF (datatype) - the datatype is abandoned. The table value function is similar toa table, so this should map without problem
''' </summary>
Public Class RndprGetSpecificationsWithVersionFiltered_Result

Public Property SpecCount As Integer

''' <summary>
''' SP and SP_VERSION are nullable, so a row may come back without them.
''' </summary>
Public Property SP As Decimal?

Public Property SP_VERSION As Decimal?

Public Property SP_VALUE As String

''' <summary>
''' Still mapped, but any use of it gives a compile-time warning.
''' </summary>
<Obsolete>
Public Property DESCRIPTION_MAIN As String


Public Property SS_DESC As String

Public Property SS_COLOR As String

Public Property BASE_UOM As String
End Class
