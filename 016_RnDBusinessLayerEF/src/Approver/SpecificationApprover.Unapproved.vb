' Checks whether an approval record belongs to the current specification's SP, version and SS and
' has not passed.
Imports RnD.Model.EF
Imports RnD.Common.Enums

Namespace Approver

    Partial Public Class SpecificationApprover
        Inherits EntityApprover(Of RndvSp, RndvSpApproval)

        ''' <summary>
        ''' SS must have a value here. PASSED counts as unapproved for any value other than True.
        ''' </summary>
        Private Function IsSpecificationUnapproved(ByVal aApproval As RndvSpApproval) As Boolean
            Return aApproval.SP = mEntity.SP AndAlso aApproval.SP_VERSION = mEntity.SP_VERSION AndAlso aApproval.SS = mEntity.SS.Value AndAlso aApproval.PASSED <> NullableBool.[True]
        End Function

    End Class

End Namespace
