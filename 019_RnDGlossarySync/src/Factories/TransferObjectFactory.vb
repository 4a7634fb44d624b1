Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Glossary.Sync.TransferObjects
Imports RnD.Model.Repo.Interfaces

Namespace Factories
    Public Class TransferObjectFactory
        Implements ITransferObjectFactory

        ''' <summary>
        ''' Each call builds a new copier and hands it the same source and target units of work.
        ''' Copiers made in one run therefore share both contexts and see each other's pending
        ''' changes.
        ''' </summary>
        Public Function GetObject(aSyncObjectDTO As SyncObjectDTO, aSourceUoW As IUnitOfWork, aTargetUoW As IUnitOfWork, aSyncCommon As ISyncCommon, aStatusModifierApi As IStatusModifierApi, aLanguageEntityTransferer As ILanguageEntityTransferer) As ITransferObject Implements ITransferObjectFactory.GetObject
            ' Only Type decides the copier. Every other field of the DTO just passes through to
            ' the constructor.
            Select Case (aSyncObjectDTO.Type)
                Case Common.Enums.ObjectType.Au
                    Return New AuTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Ie
                    Return New IeTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Mt
                    Return New MtTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Ip
                    Return New IpTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Pr
                    Return New PrTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Pp
                    Return New PpTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.St
                    Return New StTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Rt
                    Return New RtTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Ly
                    Return New LyTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Wt
                    Return New WtTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Tk 'Termkategori
                    Return New TkTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Cp
                    ' Cp is built without aStatusModifierApi. The same holds for LoTyp, Lo, Ss,
                    ' Al, Fn, Gr, Reg, Syn, LcoTyp and OTyp, so the status API is ignored for
                    ' those types.
                    Return New CpTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Cy
                    Return New CyTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.LoTyp
                    Return New LoTypeTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Lo
                    Return New LoTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Ss
                    Return New SsTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Al
                    Return New AlTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Fn
                    Return New FnTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Gr
                    Return New GrTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Reg
                    Return New RegTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Syn
                    Return New SynTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Comp
                    Return New CompTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Et
                    Return New EtTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Scht
                    Return New SchtTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.LcoTyp
                    ' LcoTyp is handled by LcTypeTransferObject. Lc has its own LcTransferObject
                    ' further down, so the two must not be swapped.
                    Return New LcTypeTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.OTyp
                    ' OTyp is handled by StypeTransferObject, so a search by class name alone will
                    ' not find the type it serves.
                    Return New StypeTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Fr
                    Return New FrTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.EqTp
                    Return New EqTpTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Eq
                    Return New EqTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Cm
                    Return New CmTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Common.Enums.ObjectType.Lc
                    Return New LcTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case Else
                    ' Types without a case here yield Nothing, so callers must check the result
                    ' before use. A new ObjectType value also needs a case here.
                    Return Nothing
            End Select
        End Function
    End Class

End Namespace
