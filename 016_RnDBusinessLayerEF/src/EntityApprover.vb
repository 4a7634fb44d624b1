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

    ''' <summary>
    ''' The approvers of the target status, built once per instance by the subclass.
    ''' </summary>
    Protected mApproverUsers As List(Of Global.RnD.Model.IUserCustomApproval)

    ''' <summary>
    ''' Short description of the custom function that may replace the approver list when the
    ''' entity has ad hoc approval; set by the subclass.
    ''' </summary>
    Protected mCustomFunctionIdentifier As String

    Public Sub New(aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection), aEntity As TEntity)

        MyBase.New(aSession)
        mEntity = aEntity

    End Sub

    Public MustOverride Sub FillApprovers(aSsFrom As Decimal, aSsTo As Decimal) Implements BusinessLayer.Interfaces.Approver.IEntityApprover.FillApprovers

    ''' <summary>
    ''' The approver list to use for a transition from aSsFrom to aSsTo; without a custom rule it
    ''' is lUsers unchanged.
    ''' </summary>
    Protected Overridable Function HandleCustomApprovers(lUsers As List(Of Global.RnD.Model.IUserCustomApproval), aSsFrom As Decimal, aSsTo As Decimal) As List(Of Global.RnD.Model.IUserCustomApproval)
        Return lUsers
    End Function

    Public MustOverride Sub FillLastStatusChange() Implements BusinessLayer.Interfaces.Approver.IEntityApprover.FillLastStatusChange

    Public MustOverride Sub FillEffectiveTill() Implements BusinessLayer.Interfaces.Approver.IEntityApprover.FillEffectiveTill

    Public MustOverride Sub FillEffectiveFrom() Implements BusinessLayer.Interfaces.Approver.IEntityApprover.FillEffectiveFrom

    Public MustOverride Function HasEverybodyApproved() As Boolean Implements BusinessLayer.Interfaces.Approver.IEntityApprover.HasEverybodyApproved

    Public MustOverride Function SetPassedProperty(aUser As Global.RnD.Model.EF.RndvUs, aPassed As Boolean, Optional aUserName As String = Nothing) As Boolean Implements BusinessLayer.Interfaces.Approver.IEntityApprover.SetPassedProperty

    Public MustOverride Sub ClearApproval(Optional aIsRejected As Boolean = False) Implements BusinessLayer.Interfaces.Approver.IEntityApprover.ClearApproval

    Public MustOverride Function IsPendingApproval() As Boolean Implements BusinessLayer.Interfaces.Approver.IEntityApprover.IsPendingApproval

    ''' <summary>
    ''' Drops the cached approver list; the instance is not used afterwards.
    ''' </summary>
    Public Overridable Sub Dispose() Implements BusinessLayer.Interfaces.Approver.IEntityApprover.Dispose
        mApproverUsers = Nothing
    End Sub

End Class
