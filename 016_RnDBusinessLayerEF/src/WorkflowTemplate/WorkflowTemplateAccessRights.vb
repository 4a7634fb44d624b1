Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces

Namespace WorkflowTemplate
    ''' <summary>
    ''' Reads and updates the access rights of one workflow template, identified by its id and
    ''' version, on top of the shared AccessRights base.
    ''' </summary>
    Public Class WorkflowTemplateAccessRights
        Inherits AccessRights
        Implements IWorkflowTemplateAccessRights

        ''' <summary>
        ''' The session passed to the base supplies the Session context that both methods below
        ''' query.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO) _
            Implements IWorkflowTemplateAccessRights.GetHeaders

            ' Only rows with UP greater than -1 are listed; rows with UP of -1 or lower are left
            ' out.
            Dim lRndvWfTpArs As List(Of RndvWfTpAc) = Session.Context.RndvWfTpAc.Where(Function(lAr) lAr.WF_TP = aId AndAlso
                                                                                         lAr.WF_TP_VERSION = aVersion AndAlso
                                                                                         lAr.UP > -1).Select(Function(lAr) lAr).ToList
            ' The filtered rows for this id and version become the returned AccessRightDTO list
            ' through MapEntitites.
            Return MapEntitites(lRndvWfTpArs)
        End Function

        ''' <summary>
        ''' Changes the rights of the template given by aWtId and aWtVersion, taking both the new
        ''' and the old right lists.
        ''' </summary>
        Friend Overloads Sub Update(
            aNewAccessRights As List(Of AccessRightDTO),
            aOldAccessRights As List(Of AccessRightDTO),
            aWtId As Decimal?,
            aWtVersion As Decimal?) Implements IWorkflowTemplateAccessRights.Update

            ' The template found here is the parent that the rights are attached to.
            Dim lParentInstance As RndvWfTp = Session.Context.RndvWfTp.FindFast(Session.Context, aWtId, aWtVersion)
            ' A missing template stops the update before any rights are changed, raising a
            ' translated business error.
            If lParentInstance Is Nothing Then
                Throw New BusinessException(GetTranslatedException("WorkflowTemplateAccessRights"))
            End If
            ' The new list, the old list and the parent all go to SetAccessRights, which applies
            ' the change.
            SetAccessRights(aNewAccessRights, aOldAccessRights, lParentInstance)
        End Sub
    End Class

End Namespace
