' Reads and changes the attribute values attached to one info card of a request, on top of the
' generic AttributeInheriter base. GetAll joins saved rows with rows added in this context but not
' yet saved, maps them to DTOs, applies formats and fills value lists. The public assign, delete
' and update methods find the info card or attribute row by composite key and throw a
' BusinessException when it is missing. The Protected overrides give the base class its hooks:
' which attributes can be inherited at link and object level, how a new row is built, the next
' sequence number, and the audit text for each change.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Request

    Class RequestInfoCardAttributes
        Inherits AttributeInheriter(Of RndvRqIcAu, RndvRqIc, RndvRtIp, RndvIp)
        Implements IRequestInfoCardAttributes

        Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Takes the three parts of the info card key (request, info card, node), the same values
        ''' AssignAttribute reads from ParentId, SecondaryParentId and ParentNode.
        ''' </summary>
        Friend Function GetAll(aParentId As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal) As IEnumerable(Of AttributeDTO) Implements IRequestInfoCardAttributes.GetAll
            Dim attributeDTO As AttributeDTO
            Dim attributeDTOs As New List(Of AttributeDTO)
            ' Saved rows come back ordered by AUSEQ; pending rows added below are appended after
            ' them without sorting.
            Dim rndvRqIcAu = (From i In Session.Context.RndvRqIcAu
                              Where i.RQ = aParentId AndAlso
                                  i.IC = aInfoCardId AndAlso
                                  i.ICNODE = aInfoCardNode
                              Order By i.AUSEQ
                              Select i).ToList()

            ' Add attributes that have been already assigned to the Parent Info Card and have not yet been synced back to database
            rndvRqIcAu.AddRange((From x In Session.Context.ChangeTracker.Entries(Of RndvRqIcAu)()
                                 Where x.State = Entity.EntityState.Added AndAlso
                                x.Entity.RQ = aParentId AndAlso
                                x.Entity.IC = aInfoCardId AndAlso
                                x.Entity.ICNODE = aInfoCardNode
                                Select x.Entity))


            ' We evaluate both Info Card and Questionnaire Attribute Usages...
            For Each rndvRqIcAuRecord In rndvRqIcAu
                ' ...but there are only information about list of attributes of Question (choices). Therefore, we need to exclude list of attributes of Questionnaires
                ' As we do not have Questionnaire Attribute Attribute Group...so we use this condition. However, when we need to re-introduce Questionnaire Attribute Attribute Group
                ' then it would be necessary to change it.
                If rndvRqIcAuRecord.RndvAu Is Nothing Then Continue For

                ' The compiled mapper builds the DTO; the next lines then overwrite fields the
                ' mapping does not settle.
                attributeDTO = CustomMapper.RndvRqIcAu_DtoCompiled.Invoke(rndvRqIcAuRecord)
                ' Without the GMP license, CommentRequired is always reported as False, whatever
                ' the mapping produced.
                attributeDTO.CommentRequired = If(Session.Licenses.RnDSuiteGMP, attributeDTO.CommentRequired, NullableBool.False)
                attributeDTO.Format = rndvRqIcAuRecord.RndvAu.FORMAT

                ' The helper returns the DTO, so the result must be assigned back.
                attributeDTO = FormatAttributeValueIfPossible(attributeDTO) ' Add format
                attributeDTOs.Add(attributeDTO)
            Next
            ' Value lists are filled once for the whole list after the loop, not row by row.
            FillValueList(attributeDTOs)

            Return attributeDTOs
        End Function

        Public Function AssignAttribute(aAttributeDTO As AttributeDTO) As AttributeDTO Implements IRequestInfoCardAttributes.AssignAttribute
            ' Key order is request, info card, node. If no info card matches, nothing is changed
            ' and the exception carries the attribute's short description.
            Dim infocard = Session.Context.RndvRqIc.FindFast(Session.Context, {aAttributeDTO.ParentId, aAttributeDTO.SecondaryParentId, aAttributeDTO.ParentNode})
            If infocard Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("AssignAttributeFailed"), aAttributeDTO.ShortDescription))
            Else
                AddAttribute(aAttributeDTO, infocard)
                ' Returns the caller's DTO rather than the DTO AddAttributeToDbSet builds.
                Return aAttributeDTO
            End If
        End Function

        Public Sub DeleteAttribute(aAttributeDTO As AttributeDTO) Implements IRequestInfoCardAttributes.DeleteAttribute
            ' The info card lookup only checks that the card exists; RemoveAttribute receives only
            ' the DTO.
            Dim infocard = Session.Context.RndvRqIc.FindFast(Session.Context, {aAttributeDTO.ParentId, aAttributeDTO.SecondaryParentId, aAttributeDTO.ParentNode})
            If infocard Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("AssignAttributeFailed"), aAttributeDTO.ShortDescription))
            Else
                RemoveAttribute(aAttributeDTO)
            End If
        End Sub

        Public Sub UpdateAttribute(aAttributeDTO As AttributeDTO) Implements IRequestInfoCardAttributes.UpdateAttribute
            ' The five-part key adds the attribute ID and its sequence to the info card key, so it
            ' points to exactly one usage row.
            Dim orderListValue = Session.Context.RndvRqIcAu.FindFast(Session.Context, {aAttributeDTO.ParentId, aAttributeDTO.SecondaryParentId, aAttributeDTO.ParentNode, aAttributeDTO.ID, aAttributeDTO.Sequence})

            If orderListValue Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("AssignAttributeFailed"), aAttributeDTO.ShortDescription))
            Else
                ' Only VALUE is changed on the tracked entity; nothing is saved here.
                orderListValue.VALUE = aAttributeDTO.Value
            End If

        End Sub


#Region "Attributes (Admin)"

        Protected Overrides Function GetLinkLevelAttributes(aConfigurationalLinkObject As RndvRtIp) As List(Of AttributeToBeAssigned)
            Dim attributesList = (From attributeObject In New NavigableRndvRtIp(Session, aConfigurationalLinkObject, False).RndvRtIpAu
                                  Select New AttributeToBeAssigned(attributeObject, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList()
            ' Every list-building override in this region runs NormalizeAttributeVersions before
            ' returning its list.
            NormalizeAttributeVersions(attributesList)
            Return attributesList
        End Function

        Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As RndvIp) As List(Of AttributeToBeAssigned)
            Dim attributesList = (From attributeObject In aConfigurationalObject.RndvIpAu
                                  Select New AttributeToBeAssigned(attributeObject, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList()
            NormalizeAttributeVersions(attributesList)
            Return attributesList
        End Function

        Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As RndvRtIp) As List(Of AttributeToBeAssigned)
            ' An attribute counts as mandatory only when its attribute record has INHERIT_AU =
            ' Yes. If RndvAu is Nothing, the ?. comparison yields Nothing, which Where treats as
            ' false, so the attribute is left out.
            Dim attributesList = (From attributeObject In New NavigableRndvRtIp(Session, aConfigurationalLinkObject, False).RndvRtIpAu
                                Where New NavigableRndvRtIpAu(Session, attributeObject, False).RndvAu?.INHERIT_AU = ThreeState.Yes
                                  Select New AttributeToBeAssigned(attributeObject, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList()
            NormalizeAttributeVersions(attributesList)
            Return attributesList
        End Function

        Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As RndvIp) As List(Of AttributeToBeAssigned)
            ' Same rule as the link-level version, applied to the object's own attribute usages.
            Dim attributesList = (From attributeObject In aConfigurationalObject.RndvIpAu
                                  Where New NavigableRndvIpAu(Session, attributeObject, False).RndvAu?.INHERIT_AU = ThreeState.Yes
                                  Select New AttributeToBeAssigned(attributeObject, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList()
            NormalizeAttributeVersions(attributesList)
            Return attributesList
        End Function

        Protected Overrides Function AddAttributeToDbSet(aAttributeToBeAssigned As AttributeToBeAssigned, aOperationalObject As RndvRqIc) As AttributeDTO
            ' The key fields come from the parent info card. The WHAT audit text and the language
            ' delegate are set before the row is added to the set.
            Dim attributeInfocard = New RndvRqIcAu() With {.RQ = aOperationalObject.RQ, .IC = aOperationalObject.IC, .ICNODE = aOperationalObject.ICNODE, .WHAT = What.InfoCardAttributeAdded.GetDescription(), .AddLanguageInstanceDelegate = AddressOf LanguageCreator.UpdateLanguageInstance}
            ' The attribute definition is looked up by both ID and version, so each row refers to
            ' one exact version.
            attributeInfocard.RndvAu = Session.Context.RndvAu.FindFast(Session.Context, {aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version})
            aAttributeToBeAssigned.MapTo(attributeInfocard)
            ' Runs after MapTo so it sees the AU, AU_VERSION and VALUE that MapTo copied in, and
            ' it uses the value-list type from the definition found above.
            TrySetValueListTranslations(attributeInfocard.AU, attributeInfocard.AU_VERSION, attributeInfocard.VALUE, attributeInfocard.RndvAu.VALUE_LIST_TP, attributeInfocard)
            Session.Context.RndvRqIcAu.AddFast(Session.Context, attributeInfocard)

            ' The following line is used to preserve current NAV Level for Audit Trail
            attributeInfocard.OverridableParentView = aAttributeToBeAssigned.ConfigurationalParent

            ' A new DTO is mapped from the built entity, so it reflects what was actually stored
            ' in the row.
            Dim mappedAttribute As New AttributeDTO
            CustomMapper.Map(attributeInfocard, mappedAttribute)
            Return mappedAttribute
        End Function

        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
            ' The entity argument is not used; each of the three audit methods returns a fixed
            ' WHAT description.
            Return New AttributeAuditDetails() With {.What = What.InfoCardAttributeUpdated.GetDescription()}
        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = What.InfoCardAttributeAdded.GetDescription()}
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = What.InfoCardAttributeRemoved.GetDescription()}
        End Function

        Protected Overrides Function GetSequenceNumber(aParentInstace As RndvRqIc) As Decimal
            ' The next sequence is computed from rows held in memory (Local, which includes
            ' unsaved additions) and from database rows. A row can appear in both lists, which
            ' does not change the maximum.
            Dim attributeUsage = (From x In Session.Context.RndvRqIcAu.Local
                                  Where x.RQ = aParentInstace.RQ AndAlso
                                    x.IC = aParentInstace.IC AndAlso
                                    x.ICNODE = aParentInstace.ICNODE).ToList()

            attributeUsage.AddRange((From x In Session.Context.RndvRqIcAu
                                     Where x.RQ = aParentInstace.RQ AndAlso
                                         x.IC = aParentInstace.IC AndAlso
                                         x.ICNODE = aParentInstace.ICNODE
                                     Select x).ToList())

            ' When there are no rows, sequencing starts at 1. Otherwise it is the highest AUSEQ
            ' plus one: for example, existing 1 and 3 give 4, and gaps are not reused.
            If Not attributeUsage.Any Then
                Return 1
            Else
                Return attributeUsage.Select(Function(aX) aX.AUSEQ).Max + 1
            End If
        End Function

#End Region
    End Class

End Namespace
