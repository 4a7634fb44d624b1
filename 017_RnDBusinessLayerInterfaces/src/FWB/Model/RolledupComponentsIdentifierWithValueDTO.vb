' Wraps a rolled-up component in a tree node with a parent link and child list. This lets the same
' component be told apart by the path of component IDs leading to it.
Namespace FWB.Model

    Public Class RolledupComponentsIdentifierWithValueDTO

        Public Sub New()

            ParentObject = Nothing
            ' Starts with an empty child list, so children can be added without a null check.
            ChildrenObjects = New List(Of RolledupComponentsIdentifierWithValueDTO)

        End Sub

        Public Property ParentObject As RolledupComponentsIdentifierWithValueDTO
        Public Property ChildrenObjects As List(Of RolledupComponentsIdentifierWithValueDTO)
        Public Property Data As FormulationRolledupComponentDTO

        ''' <summary>
        ''' Joins the IDs from the root down to this node with "#". For example, ID 5 under parent 3
        ''' under root 1 gives "1#3#5". Data and every ancestor's Data.ID must be set.
        ''' </summary>
        Public ReadOnly Property HierarchyIdentifier As String
            Get
                Dim ret As String = Data.ID.Value.ToString
                Dim parentComp = Me.ParentObject
                Do Until parentComp Is Nothing
                    ret = $"{parentComp.Data.ID.Value.ToString}#{ret}"
                    parentComp = parentComp.ParentObject
                Loop
                Return ret
            End Get

        End Property
    End Class

End Namespace
