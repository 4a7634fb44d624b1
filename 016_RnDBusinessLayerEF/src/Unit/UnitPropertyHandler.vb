' Maps unit strings between computed, main and displayed forms through the session context's
' RndvUnit rows, returning the input unchanged when the language id is 1 or the input is Nothing.
' Each direction has its own dictionary, so repeated lookups skip the query; units with no
' matching row are returned as given, not cached, and queried again next time.
Imports RnD.Common.Enums

Namespace Unit
	Public Class UnitPropertyHandler
		Inherits Base.BusinessObject

        ''' <summary>
        ''' Computed unit to main unit, filled only by GetUnitMainProperty.
        ''' </summary>
        Dim _mainCache As New Dictionary(Of String, String)
        ''' <summary>
        ''' Main unit to displayed unit, filled only by GetTranslatedUnit.
        ''' </summary>
        Dim _translationCache As New Dictionary(Of String, String)

        Public Sub New(ByVal aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
			MyBase.New(aSession)
		End Sub

        Public Function GetUnitMainProperty(ByVal aUnit As String) As String
            Dim unitMain As String = aUnit
            If Session.LanguageId <> 1 AndAlso aUnit IsNot Nothing Then
                Dim unitMainString = String.Empty
                If Not _mainCache.TryGetValue(aUnit, unitMainString) Then
                    ' Takes the first row if several share the computed value.
                    Dim unitObj = Session.Context.RndvUnit.FirstOrDefault(Function(x) x.UNIT_COMPUTED = aUnit)
                    If unitObj IsNot Nothing Then
                        unitMain = unitObj.UNIT_MAIN
                        _mainCache.Add(aUnit, unitMain)
                    End If
                Else
                    unitMain = unitMainString
                End If
            End If

            Return unitMain
        End Function

        Public Function GetTranslatedUnit(ByVal aUnitMain As String) As String
            Dim unit As String = aUnitMain
            If Session.LanguageId <> 1 AndAlso aUnitMain IsNot Nothing Then
                Dim unitString = String.Empty
                If Not _translationCache.TryGetValue(aUnitMain, unitString) Then
                    ' Same first-match rule, here on UNIT_MAIN.
                    Dim unitObj = Session.Context.RndvUnit.FirstOrDefault(Function(x) x.UNIT_MAIN = aUnitMain)
                    If unitObj IsNot Nothing Then
                        unit = unitObj.UNIT
                        _translationCache.Add(aUnitMain, unit)
                    End If
                Else
                    unit = unitString
                End If
            End If

            Return unit
        End Function
    End Class
End Namespace
