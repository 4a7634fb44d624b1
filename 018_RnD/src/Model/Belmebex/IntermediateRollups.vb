' Holds two separate lists of intermediate rollups, both settable and Nothing until they are
' assigned.
Imports RnD.Model
Imports Newtonsoft.Json
Imports RnD.Model.Belmebex

Namespace Model.Belmebex
Public Class IntermediateRollups
    Implements IIntermediateRollups

    Public Property Intermediate As List(Of IIntermediateRollup) Implements IIntermediateRollups.Intermediate
    Public Property CurrentComponents As List(Of IIntermediateRollup) Implements IIntermediateRollups.CurrentComponents

End Class
End Namespace
