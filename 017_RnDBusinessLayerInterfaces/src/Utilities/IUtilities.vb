' Declares lookup helpers for units, bill-of-material usages, description validation by object
' type, and the allow-any preference flag. Units can be listed in full, limited to time and count
' based units, or fetched per specification and location.
Imports System.Collections.Generic
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model


Namespace Utilities
    Public Interface IUtilities

        Function GetUnits() As List(Of String)
        Function GetUnits(ByVal aSpecificationId As Decimal?, ByVal aLocation As Decimal?) As SpecificationUnits
        Function GetTimeAndCountBasedUnits() As List(Of String)
        Function GetBomUsages() As List(Of BomUsageDTO)

        ''' <summary>
        ''' description defaults to an empty string, so callers may pass only the short description.
        ''' </summary>
        Function ValidateDescription(ByVal objecttype As ObjectType, ByVal shortdescription As String, Optional ByVal description As String = "") As ValidatedObjectDTO
        Function GetAllowAnyPref() As Boolean

    End Interface
End Namespace
