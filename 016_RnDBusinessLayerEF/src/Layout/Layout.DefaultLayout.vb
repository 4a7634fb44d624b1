Imports RnD.Common.Enums

Namespace Layout

Partial Public Class Layout

    ''' <summary>
    ''' The active layout of a layout type that carries the DefaultLayoutIDForLayoutType_
    ''' preference, the one an info field gets when it names none (020's bill of materials);
    ''' 0 when no layout of the type carries it.
    ''' </summary>
    Public Function GetDefaultLayoutOfInfoField(ByVal aLayoutType As LayoutType) As Decimal
        Dim lPrefKey As String = Preferences.DefaultLayoutIDForLayoutType_.ToString()
        Dim lLayoutType As Decimal = aLayoutType
        Return (From lLy In Session.Context.RndvLy
                Join lPref In Session.Context.RndvLyPref On lLy.LY Equals lPref.LY And lLy.VERSION Equals lPref.VERSION
                Where lLy.LY_TP = lLayoutType AndAlso lLy.ACTIVE = NullableBool.True AndAlso lPref.PREF_NAME = lPrefKey
                Select lLy.LY).FirstOrDefault()
    End Function

End Class
End Namespace
