Imports RnD.Common
Imports RnD.Common.Interfaces

''' <summary>
''' Base for approvers of one entity, which is passed in at construction.
''' </summary>
Public MustInherit Class EntityApprover(Of TEntity As IEntity, TAEntity As IApprovalEntity)
    Inherits Base.BusinessObject
    Implements BusinessLayer.Interfaces.Approver.IEntityApprover

    ''' <summary>
    ''' Set by the constructor for subclasses to use.
    ''' </summary>
    Protected mEntity As TEntity

    Public Sub New(aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection), aEntity As TEntity)

        MyBase.New(aSession)
        mEntity = aEntity

    End Sub

End Class
