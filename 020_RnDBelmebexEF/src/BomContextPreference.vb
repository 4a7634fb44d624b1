' Reads the bom defaultSpecContext preference row and parses its stored value as a decimal, while
' NO_CONTEXT holds 0.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Public Class BomContextPreference

    Public Shared ReadOnly PREF_TP As String = "bom"
    Public Shared ReadOnly PREF_NAME As String = "defaultSpecContext"
    Public Shared ReadOnly NO_CONTEXT As Decimal = 0

    Public Shared Function GetPreference(ByVal Session As ISession(Of Model.EF.RnDConnection)) As Decimal

        ' If no row matches, the PREF_VALUE read throws, and non-numeric text makes Decimal.Parse
        ' throw.
        Dim aSpecContext As Decimal = Decimal.Parse(
                    Session.Context.RndvPref.FirstOrDefault(Function(x) x.PREF_TP = PREF_TP AndAlso x.PREF_NAME = PREF_NAME).PREF_VALUE)

        Return aSpecContext


    End Function

End Class
