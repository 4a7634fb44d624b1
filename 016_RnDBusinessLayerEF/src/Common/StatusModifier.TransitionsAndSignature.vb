' Loads a lifecycle's transitions, each paired with its functional access rights, through the
' session cache, and verifies electronic signatures with auditing. Both loaders use the same group
' join and differ only in filter and cache string. Signature checks delegate to the unaudited
' verifier and add an audit entry only on success.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.License
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.Attributes.Licenses
Imports RnD.Model.EF

Namespace Common
    Partial Public Class StatusModifier
        Inherits BusinessObject
        Implements IStatusModifier

        ''' <summary>
        ''' Each transition gets the access-right rows matching all five fields (LC, VERSION,
        ''' SS_FROM, SS_TO, TR_NO); a transition with no such rows gets an empty group. aLifecycle
        ''' must have a value, since .Value throws on Nothing.
        ''' </summary>
        Private Function GetTransitions(aLifecycle As Decimal?, aVersion As Decimal) As List(Of Transition)

            ' The string given to the cache joins lifecycle and version, so lifecycle 3 and
            ' version 1 give "3LC1".
            Return DirectCast(Session, IBusinessLayerSession).Cache.GetLcTrWithFars(Nothing, (From LcTr In Session.Context.RndvLcTr
                    Group Join LcFa In Session.Context.RndvLcFa
                        On New With {LcTr.LC, LcTr.VERSION, LcTr.SS_FROM, LcTr.SS_TO, LcTr.TR_NO} Equals New With {LcFa.LC, LcFa.VERSION, LcFa.SS_FROM, LcFa.SS_TO, LcFa.TR_NO}
                                Into FARs = Group), aLifecycle.Value & "LC" & aVersion, Function(aEntity, template) Function(x) x.LcTr.LC = aLifecycle.Value AndAlso x.LcTr.VERSION = aVersion, Function(x) New Transition With {.FunctionalAccessRights = x.FARs, .RndvLcTr = x.LcTr})
        End Function

        ''' <summary>
        ''' Restricts the result to transitions leaving status aSsFrom; both nullable arguments must
        ''' have values.
        ''' </summary>
        Private Function GetTransitionsForStatus(aSsFrom As Decimal?, aLifecycle As Decimal?, aVersion As Decimal) As List(Of Transition)
            ' The string adds the source status, so 3, 1 and 5 give "3S1S5", unlike the "LC"
            ' string of GetTransitions.
            Return DirectCast(Session, IBusinessLayerSession).Cache.GetLcTrWithFars(Nothing, (From LcTr In Session.Context.RndvLcTr
                    Group Join LcFa In Session.Context.RndvLcFa
                        On New With {LcTr.LC, LcTr.VERSION, LcTr.SS_FROM, LcTr.SS_TO, LcTr.TR_NO} Equals New With {LcFa.LC, LcFa.VERSION, LcFa.SS_FROM, LcFa.SS_TO, LcFa.TR_NO}
                                Into FARs = Group), aLifecycle.Value & "S" & aVersion & "S" & aSsFrom.Value, Function(aEntity, template) Function(x) x.LcTr.LC = aLifecycle.Value AndAlso x.LcTr.VERSION = aVersion AndAlso x.LcTr.SS_FROM = aSsFrom.Value, Function(x) New Transition With {.FunctionalAccessRights = x.FARs, .RndvLcTr = x.LcTr})
        End Function

        Private Function VerifyElectronicSignature(aTransitions As IEnumerable(Of Transition), aCredentials As UserCredentialsDTO, aEntity As IAuditable, aWhy As String) As RndvUs
            Dim lUser As RndvUs
            lUser = VerifyElectronicSignatureWithoutAudit(aTransitions, aCredentials, aEntity, aWhy)
            ' Failed verification returns Nothing and writes no audit entry.
            If lUser Is Nothing Then
                Return Nothing
            End If
            ' Audit entry is written only after the signature has been accepted.
            InsertAuditEntry(aEntity, What.ElecSigVerified, "")
            Return lUser
        End Function
    End Class

End Namespace
