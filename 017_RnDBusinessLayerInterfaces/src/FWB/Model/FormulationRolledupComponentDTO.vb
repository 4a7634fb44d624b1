' Represents a component line in the rolled-up view of a formulation, holding the summed quantity
' both as a number and as text. Its object type differs from the plain component line.
Imports Newtonsoft.Json
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace FWB.Model

    Public Class FormulationRolledupComponentDTO
        Inherits FormulationComponentHeaderDTO

        Public Sub New()

            ' Rolled-up lines start as Visible, while plain component lines start as ReadOnly.
            AllowModify = AllowModify.Visible

        End Sub
        Public Property RolledupQuantity As Double?
        Public Property StringRolledupQuantity As String

        Public Property AllowModify As AllowModify

        Public Overrides ReadOnly Property ObjectType As Enums.ObjectType
            Get
                Return RnD.Common.Enums.ObjectType.FormulationBuilderRolledUpComponentLine
            End Get
        End Property

    End Class

End Namespace
