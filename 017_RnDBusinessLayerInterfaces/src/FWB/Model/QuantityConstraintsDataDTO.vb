' Holds the solver's quantity bounds per variable and a map from material ID to variable index. It
' also holds the fixed material IDs and fixed calculated values.
Imports System.Linq.Expressions
Imports Newtonsoft.Json
Imports RnD.Common
Imports RnD.Common.Interfaces

Namespace FWB.Model
Public Class QuantityConstraintsDataDTO
    Public Property MinConstraints As Double()
    Public Property MaxConstraints As Double()
    Public Property VariableCount As Integer
    Public Property MaterialToVariableDictionary As Dictionary(Of Decimal, Integer)
    Public Property FixedMaterialIds As List(Of Decimal)
    Public Property FixedCalculatedValues As Dictionary(Of String, Double)
End Class
End Namespace
