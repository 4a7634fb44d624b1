Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Glossary.Sync.Interfaces
Imports RnD.Glossary.Sync.TransferObjects
Imports RnD.Model.Repo.Interfaces

Namespace Factories
    ''' <summary>
    ''' Picks and builds the copier that moves one glossary object from the source unit of work to
    ''' the target one, based on the object type carried in the sync DTO. The caller supplies
    ''' everything a copier needs and gets it back only as an ITransferObject, so the concrete class
    ''' stays hidden from it. The class holds no fields, so one call cannot affect another through
    ''' the factory itself. The factory only constructs the copier, and running the copy is left to
    ''' whoever holds the returned object.
    ''' </summary>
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
                ' aSyncObjectDTO must not be Nothing, because its Type is read before any case is
                ' tried. The other arguments are passed on unchecked. Each ObjectType value
                ' appears in at most one case below, so the order of the cases does not change
                ' which copier is built.
                Case RnD.Common.Enums.ObjectType.Attribute
                    Return New AuTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.InfoFieldDefinition
                    Return New IeTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.MethodDefinition
                    Return New MtTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.InfoProfile
                    Return New IpTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                ' ParameterDefinition and ParameterProfile get different copiers, Pr and Pp, even
                ' though both receive the same six arguments.
                Case RnD.Common.Enums.ObjectType.ParameterDefinition
                    Return New PrTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.ParameterProfile
                    Return New PpTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                ' SampleType maps to StTransferObject, while SpecificationType further down uses
                ' StypeTransferObject, so these two similar names serve different types.
                Case RnD.Common.Enums.ObjectType.SampleType
                    Return New StTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.RequestTemplate
                    Return New RtTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.Layout
                    Return New LyTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.WorksheetType
                    Return New WtTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                ' The class is named Tk while the case is ObjectType.Task, so a search for the
                ' task copier must look under this name.
                Case RnD.Common.Enums.ObjectType.Task 'Termkategori
                    Return New TkTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.Component
                    ' Cp is built without aStatusModifierApi. The same holds for LoTyp, Lo, Ss,
                    ' Al, Fn, Gr, Reg, Syn, LcoTyp and OTyp, so the status API is ignored for
                    ' those types.
                    Return New CpTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                ' From here on, the list mixes copiers that take the status API with ones that
                ' don't. Check the constructor's argument list before adding or moving a case.
                Case RnD.Common.Enums.ObjectType.ChartType
                    Return New CyTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                ' LocationType and Location have separate copiers whose names differ only by Type,
                ' so the two must not be swapped.
                Case RnD.Common.Enums.ObjectType.LocationType
                    Return New LoTypeTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.Location
                    Return New LoTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.Status
                    Return New SsTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.Allergen
                    Return New AlTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.ComponentFunction
                    Return New FnTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.ComponentGroup
                    Return New GrTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.Regulation
                    Return New RegTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.Synonym
                    Return New SynTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                ' SpecificationComponent goes to CompTransferObject, which takes the status API.
                ' Plain Component above goes to CpTransferObject, which does not.
                Case RnD.Common.Enums.ObjectType.SpecificationComponent
                    Return New CompTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                ' EventTemplate and SchedulerTemplate both get the status API, through Et and
                ' Scht.
                Case RnD.Common.Enums.ObjectType.EventTemplate
                    Return New EtTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.SchedulerTemplate
                    Return New SchtTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.LifeCycleType
                    ' LcoTyp is handled by LcTypeTransferObject. Lc has its own LcTransferObject
                    ' further down, so the two must not be swapped.
                    Return New LcTypeTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.SpecificationType
                    ' OTyp is handled by StypeTransferObject, so a search by class name alone will
                    ' not find the type it serves.
                    Return New StypeTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.Frame
                    Return New FrTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                ' EquipmentType maps to EqTpTransferObject and Equipment to EqTransferObject. Both
                ' take the status API, so they differ only in which class is built.
                Case RnD.Common.Enums.ObjectType.EquipmentType
                    Return New EqTpTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.Equipment
                    Return New EqTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                Case RnD.Common.Enums.ObjectType.Competence
                    Return New CmTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                ' LifeCycle passes the status API, unlike the LifeCycleType case above, so the two
                ' cases cannot share one constructor call.
                Case RnD.Common.Enums.ObjectType.LifeCycle
                    Return New LcTransferObject(aSyncObjectDTO, aSourceUoW, aTargetUoW, aSyncCommon, aStatusModifierApi, aLanguageEntityTransferer)
                ' No exception is raised for an unmatched type, so a missing case only shows up
                ' where the caller first uses the result.
                Case Else
                    ' Types without a case here yield Nothing, so callers must check the result
                    ' before use. A new ObjectType value also needs a case here.
                    Return Nothing
            End Select
        End Function
    End Class

End Namespace
