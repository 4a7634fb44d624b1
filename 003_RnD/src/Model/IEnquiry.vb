' Describes an enquiry that takes on the identity, life-cycle, workspace and sync contracts and
' exposes its info cards as a read-only collection.
Imports System.Collections.Generic
Imports RnD.Model.Interfaces

Namespace Model

    Public Interface IEnquiry
        Inherits IStandardCustomizationObject
        Inherits Interfaces.ICustomizationObjectWithLifeCycle
        Inherits BaseTypes.IRootId
        Inherits BaseTypes.ICustomisationObjectAssignableToWorkspace
        Inherits BaseTypes.ISynchronizable


        ReadOnly Property InfoCards As IReadOnlyCollection(Of IInfoCard)
    End Interface

End Namespace
