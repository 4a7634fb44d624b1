' Serves task definition headers for one task type and checks that the user holds the license for
' that type's feature. GetHeaders builds a query on the session's context that has not yet run.
' CheckFeatureAuthorization maps the task type to a licensed application and throws when the
' authorizer cannot grant it.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Authorize
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.TaskDefinition
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.LicenseServer
Imports RnD.Model.EF

Namespace Task
  Public Class TaskDefinitions
    Inherits SessionObject
    Implements ITaskDefinitions

    ''' <summary>
    ''' Only code in the same assembly can create this object; the session passed to the base class
    ''' provides the Context that GetHeaders queries.
    ''' </summary>
    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub
    Friend Function GetHeaders(aTaskType As String) As IQueryable(Of TaskDefinitionHeaderDTO) Implements ITaskDefinitions.GetHeaders
      ' Filtering, de-duplication and ordering run only when the caller enumerates the result.
      ' Distinct compares every projected field, so rows that share an ID but differ in any field
      ' both remain.
      Return Session.Context.RndvMyTkList.Where(Function(i) i.TK_TP = aTaskType) _
                                         .Select(Function(item) New TaskDefinitionHeaderDTO() With {
                                                                             .TaskType = item.TK_TP,
                                                                             .ID = item.TK,
                                                                             .ObjectVersion = item.VERSION,
                                                                             .Description = item.DESCRIPTION,
                                                                             .ShortDescription = item.SHORT_DESC,
                                                                             .IsPersonalTask = item.IS_PERSONAL_TASK
                                                                            }).Distinct.OrderBy(Function(x) x.Description)
    End Function

    Public Sub CheckFeatureAuthorization(aAuthorizer As IAuthorization, aTaskType As String) Implements ITaskDefinitions.CheckFeatureAuthorization
      ' Failure throws instead of returning a flag, and the feature is mapped a second time to
      ' build the message.
      If Not aAuthorizer.TryGrantUserLicense(GetFeatureFromTaskType(aTaskType)) Then
        Throw New BusinessException(aAuthorizer.GetUserLicenseMessage(GetFeatureFromTaskType(aTaskType)))
      End If
    End Sub

    Private Function GetFeatureFromTaskType(aTaskType As String) As FunctionalAccessRights.APPLIC
      Select Case aTaskType
        Case "sccreate", "sclist", "wscreate", "wslist", "chlist", "eqlist", "melist", "schlist"
          Return FunctionalAccessRights.APPLIC.CHECKLIST
        Case "speccreate", "speclist", "specapproval", "materiallist"
          Return FunctionalAccessRights.APPLIC.SPECIFICATION
        ' Any unlisted type, including an empty value, falls back here; for example "xyz" yields
        ' GENERIC_TASK.
        Case Else
          Return FunctionalAccessRights.APPLIC.GENERIC_TASK
      End Select
    End Function
  End Class

End Namespace
