' Manages the attribute rows attached to one workflow info card node. It builds on a generic
' attribute-inheritance base that calls the overrides below. GetAll combines saved rows for a
' workflow, info card and node key with rows that are added but not yet saved, maps them to DTOs
' and fills their value lists. The protected overrides give the base the link-level (RndvWfTpIp)
' and object-level (RndvIp) attributes, either all of them or only those set to inherit. They also
' create new rows, report audit states and compute the next sequence number.
#Region "Imports"

Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces.Workflow
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Workflow
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

#End Region

Namespace Workflow

    ''' <summary>
    ''' The type arguments tie the base to the attribute row, its info card parent, the link-level
    ''' configuration and the object-level configuration entities that the overrides below use.
    ''' </summary>
    Public Class WorkflowInfoCardAttributes
        Inherits AttributeInheriter(Of RndvWfIcAu, RndvWfIc, RndvWfTpIp, RndvIp)
        Implements IWorkflowInfoCardAttributes

#Region "Constructor"

        ''' <summary>
        ''' Every member reads its context, change tracker and licenses from the session passed
        ''' here.
        ''' </summary>
        Public Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region "Public Methods"

#End Region

#Region "Friend Methods"

        Friend Overloads Function GetAll(aParentId As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal) As IEnumerable(Of AttributeDTO) Implements IWorkflowInfoCardAttributes.GetAll

            Dim lReturnValue = New List(Of AttributeDTO)
            ' A query on the DbSet reads only from the database, so rows added in this session are
            ' missing here. The next line appends them after the sorted saved rows, and those
            ' added rows are not sorted by AUSEQ.
            Dim lAuInstances = Session.Context.RndvWfIcAu.Where(Function(i) i.WF = aParentId AndAlso i.IC = aInfoCardId AndAlso i.ICNODE = aInfoCardNode).OrderBy(Function(o) o.AUSEQ).ToList
            lAuInstances.AddRange(Session.Context.ChangeTracker.Entries(Of RndvWfIcAu).Where(Function(x) x.State = EntityState.Added AndAlso x.Entity.WF = aParentId AndAlso x.Entity.IC = aInfoCardId AndAlso x.Entity.ICNODE = aInfoCardNode).[Select](Function(x) x.Entity))
            For Each lRndvWfIcAu In lAuInstances
                ' Rows whose attribute definition navigation is Nothing get no DTO.
                If lRndvWfIcAu.RndvAu Is Nothing Then
                    '-- Object-level attribute is had to be removed
                    Continue For
                End If
                Dim lDto = CustomMapper.RndvWfIcAu_DtoCompiled.Invoke(lRndvWfIcAu)
                '-- Strip Approval workflow columns for a case when it's turned off
                lDto.CommentRequired = If(Session.Licenses.RnDSuiteGMP, lDto.CommentRequired, NullableBool.Undefined)
                lReturnValue.Add(lDto)
            Next
            ' Value lists are filled once, for the whole list after filtering, rather than per
            ' row.
            FillValueList(lReturnValue.AsQueryable)
            Return lReturnValue

        End Function

#End Region

#Region "Protected Methods"

        ''' <summary>
        ''' Every link-level assignment is wrapped as a candidate. NormalizeAttributeVersions is run
        ''' on each candidate list these overrides return.
        ''' </summary>
        Protected Overrides Function GetLinkLevelAttributes(aConfigurationalLinkObject As RndvWfTpIp) As List(Of AttributeToBeAssigned)

            Dim lTpAu = New NavigableRndvWfTpIp(Session, aConfigurationalLinkObject, False).RndvWfTpIpAu
            Dim lReturnValue = lTpAu.Select(Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList
            NormalizeAttributeVersions(lReturnValue)
            Return lReturnValue

        End Function

        Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As RndvIp) As List(Of AttributeToBeAssigned)

            Dim lAus = aConfigurationalObject.RndvIpAu
            Dim lReturnValue = lAus.Select(Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList
            NormalizeAttributeVersions(lReturnValue)
            Return lReturnValue

        End Function

        Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As RndvWfTpIp) As List(Of AttributeToBeAssigned)

            ' Mandatory means the attribute definition has INHERIT_AU set to Yes. Each row is
            ' checked through its own navigable wrapper.
            Dim lTpAu = New NavigableRndvWfTpIp(Session, aConfigurationalLinkObject, False).RndvWfTpIpAu.Where(Function(x) New NavigableRndvWfTpIpAu(Session, x, False).RndvAu.INHERIT_AU = ThreeState.Yes)
            Dim lReturnValue = lTpAu.Select(Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList
            NormalizeAttributeVersions(lReturnValue)
            Return lReturnValue

        End Function

        Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As RndvIp) As List(Of AttributeToBeAssigned)

            Dim lObjAu = aConfigurationalObject.RndvIpAu.Where(Function(x) New NavigableRndvIpAu(Session, x, False).RndvAu.INHERIT_AU = ThreeState.Yes)
            Dim lReturnValue = lObjAu.Select(Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList
            NormalizeAttributeVersions(lReturnValue)
            Return lReturnValue

        End Function

        ''' <summary>
        ''' The new row takes its key from the parent info card. The definition is found by id and
        ''' version so that value-list translations can use its VALUE_LIST_TP. The row is added to
        ''' the context but not saved. OverridableParentView is set only after the add.
        ''' </summary>
        Protected Overrides Function AddAttributeToDbSet(aAttributeToBeAssigned As AttributeToBeAssigned, aOperationalObject As RndvWfIc) As AttributeDTO

            Dim lInstance = New RndvWfIcAu With {.WF = aOperationalObject.WF, .IC = aOperationalObject.IC, .ICNODE = aOperationalObject.ICNODE,
                                                 .WHAT = What.AttributeAssigned.GetDescription(), .AddLanguageInstanceDelegate = AddressOf LanguageCreator.UpdateLanguageInstance}
            Dim lAu = Session.Context.RndvAu.FindFast(Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
            lInstance.RndvAu = lAu
            aAttributeToBeAssigned.MapTo(lInstance)
            TrySetValueListTranslations(lInstance.AU, lInstance.AU_VERSION, lInstance.VALUE, lAu.VALUE_LIST_TP, lInstance)
            Session.Context.RndvWfIcAu.AddFast(Session.Context, lInstance)
            lInstance.OverridableParentView = aAttributeToBeAssigned.ConfigurationalParent
            Dim lReturnValue = New AttributeDTO
            CustomMapper.Map(lInstance, lReturnValue)
            Return lReturnValue

        End Function

        ''' <summary>
        ''' Each audit state returns a fixed What description and ignores the entity argument.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails

            Return New AttributeAuditDetails With {.What = What.RecordUpdated.GetDescription()}

        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails

            Return New AttributeAuditDetails With {.What = What.RecordCreated.GetDescription()}

        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails

            Return New AttributeAuditDetails With {.What = What.RecordDeleted.GetDescription()}

        End Function

#End Region

#Region "Inherited Methods"

        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvWfIc) As Decimal

            ' Tracked rows, including ones added but not saved, are combined with database rows so
            ' that unsaved additions count. A row that is both loaded and saved appears twice,
            ' which does not change the maximum. For example, saved AUSEQ values 1, 2, 3 plus an
            ' added 4 give 5, and no rows at all give 1.
            Dim lSeqNumber = Session.Context.RndvWfIcAu.Local.Where(Function(x) x.WF = aParentInstance.WF AndAlso x.IC = aParentInstance.IC AndAlso x.ICNODE = aParentInstance.ICNODE).ToList()
            lSeqNumber.AddRange(Session.Context.RndvWfIcAu.Where(Function(x) x.WF = aParentInstance.WF AndAlso x.IC = aParentInstance.IC AndAlso x.ICNODE = aParentInstance.ICNODE).ToList())

            Return If(lSeqNumber.Any(), lSeqNumber.Select(Function(aX) aX.AUSEQ).Max() + 1D, 1D)

        End Function

#End Region

    End Class

End Namespace
