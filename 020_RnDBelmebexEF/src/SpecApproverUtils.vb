' Reports whether an approval list changed, pairing entries by SS and comparing their UserProfiles
' and Users.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports KellermanSoftware.CompareNetObjects
Imports PostSharp.Patterns.Diagnostics
Imports RnD.Common.Attributes

Public Class SpecApproverUtils

   <Log(AttributeExclude:=True)>
   Public Shared Function ApprovalsListChanged(newApprovals As List(Of ApprovalStatusInfo), oldApprovals As List(Of ApprovalStatusInfo)) As Boolean
      ' A count difference already proves a change, so the per-entry comparison is skipped.
      If newApprovals.Count <> oldApprovals.Count Then Return True
      Dim comparer As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(ApprovalStatusInfo))

      For Each newApproval In newApprovals
         ' Takes the first old entry with the same SS, so duplicate SS values aren't paired one to
         ' one.
         Dim oldApproval = oldApprovals.FirstOrDefault(Function(x) x.SS = newApproval.SS)

         If oldApproval Is Nothing OrElse comparer.Compare(newApproval.UserProfiles, oldApproval.UserProfiles).Differences.Any OrElse
            comparer.Compare(newApproval.Users, oldApproval.Users).Differences.Any Then
            Return True
         End If
      Next

      ' Other fields of matched entries are never compared.
      Return False
   End Function

End Class
