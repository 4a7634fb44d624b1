' Plain data carriers for layout preferences: a configuration lists options, each option lists its
' possible display and value pairs, and a separate record holds one chosen preference tied to a
' layout version.
Namespace Model
Public Class LayoutPreferenceConfigurationDTO

    Public Property PreferenceOptions As List(Of LayoutPreferenceOptionDTO)

End Class

Public Class LayoutPreferenceOptionDTO

    Public Property PreferenceName As String

    Public Property DefaultDisplayValue As String

    Public Property Values As List(Of PossibleLayoutPreferenceDTO)


    ''' <summary>
    ''' Every option starts as dropDown unless the caller sets another display type.
    ''' </summary>
    Public Property DisplayType As String = "dropDown"

End Class

Public Class PossibleLayoutPreferenceDTO

    Public Property DisplayValue As String
    Public Property PreferenceValue As String

End Class

Public Class LayoutPreferenceDTO

    Public Property Name As String
    Public Property Value As String
    Public Property Sequence As Decimal
    Public Property Layout As Decimal
    Public Property LayoutVersion As Decimal
    Public Property DisplayedValue As String
    Public Property DisplayedName As String

End Class


End Namespace
