' Reads, assigns, updates and removes the attributes attached to one method of a sample parameter,
' identified by the key sample, parameter group and node, parameter and node, and method and node.
' Read calls return AttributeDTO objects whose comment flag and value format are adjusted for
' display. Write calls first look up the parent method row or the attribute row and then hand off
' to the AttributeInheriter base. The base drives inheritance through the overrides here: they
' supply candidate attributes from the parameter-method link and from the method definition,
' insert new rows, number them, and describe audit events. All reads and writes go through the
' shared Session.Context, so pending additions are visible to later calls before anything is
' saved.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Common

Namespace Sample
    ''' <summary>
    ''' The generic arguments bind the base inheriter to concrete rows: the operational attribute
    ''' (RndvScMeAu), its operational parent (RndvScMe), the configurational link (RndvPrMt) and the
    ''' configurational object (RndvMt).
    ''' </summary>
    Class SampleParameterMethodAttributes
        Inherits Attribute.AttributeInheriter(Of Global.RnD.Model.EF.RndvScMeAu, Global.RnD.Model.EF.RndvScMe, Global.RnD.Model.EF.RndvPrMt, Global.RnD.Model.EF.RndvMt)
        Implements RnD.BusinessLayer.Interfaces.Sample.ISampleParameterMethodAttributes

#Region "Constructoren"
        Public Sub New(aSession As Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub
#End Region

#Region "ISampleParameterMethodAttributes Members"
        ''' <summary>
        ''' Returns every attribute for the fully keyed method, including rows added to the context
        ''' but not yet saved.
        ''' </summary>
        Friend Overloads Function GetAll(aSampleId As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal, aMethod As Decimal, aMethodNode As Decimal) As IEnumerable(Of AttributeDTO) Implements RnD.BusinessLayer.Interfaces.Sample.ISampleParameterMethodAttributes.GetAll
            Dim output As New List(Of AttributeDTO)()

            ' The database query only finds persisted rows, ordered by AUSEQ.
            Dim allAttributes As List(Of Global.RnD.Model.EF.RndvScMeAu) = Session.Context.RndvScMeAu.Where(Function(aX) aX.SC = aSampleId AndAlso aX.PG = aParameterGroup AndAlso aX.PGNODE = aParameterGroupNode AndAlso aX.PA = aParameter AndAlso aX.PANODE = aParameterNode AndAlso aX.ME = aMethod AndAlso aX.MENODE = aMethodNode).OrderBy(Function(o) o.AUSEQ).ToList()
            ' Entities in the Added state are not in the database yet, so they are pulled from the
            ' change tracker and appended after the sorted rows, without sorting.
            allAttributes.AddRange(Session.Context.ChangeTracker.Entries(Of Global.RnD.Model.EF.RndvScMeAu)().Where(Function(e) e.State = Entity.EntityState.Added AndAlso e.Entity.SC = aSampleId AndAlso e.Entity.PG = aParameterGroup AndAlso e.Entity.PGNODE = aParameterGroupNode AndAlso e.Entity.PA = aParameter AndAlso e.Entity.PANODE = aParameterNode AndAlso e.Entity.ME = aMethod AndAlso e.Entity.MENODE = aMethodNode).Select(Function(x) x.Entity))

            For Each sampleMethodAttribute In allAttributes
                ' Rows whose attribute definition navigation is not loaded or missing are skipped,
                ' because the format below is read from it.
                If sampleMethodAttribute.RndvAu Is Nothing Then
                    Continue For
                End If

                Dim OAttribute As AttributeDTO = CustomMapper.RndvScMeAu_DtoCompiled(sampleMethodAttribute)
                ' Without the GMP license the comment requirement is always reported as False,
                ' whatever the mapped value was.
                OAttribute.CommentRequired = If(Session.Licenses.RnDSuiteGMP, OAttribute.CommentRequired, NullableBool.False)
                OAttribute.Format = sampleMethodAttribute.RndvAu.FORMAT
                OAttribute = FormatAttributeValueIfPossible(OAttribute)
                output.Add(OAttribute)
            Next

            Return output
        End Function

        ''' <summary>
        ''' Like GetAll, but limited to the attribute IDs named in the layout fields, and it reads
        ''' only persisted rows. A Nothing field list gives an empty result.
        ''' </summary>
        Friend Overloads Function GetAllFromLayout(aSampleId As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal, aMethod As Decimal, aMethodNode As Decimal, aLayoutFields As List(Of String)) As IEnumerable(Of AttributeDTO) Implements RnD.BusinessLayer.Interfaces.Sample.ISampleParameterMethodAttributes.GetAllFromLayout
            Dim output As New List(Of AttributeDTO)()
            Dim allAttributes As New List(Of Global.RnD.Model.EF.RndvScMeAu)

            If aLayoutFields IsNot Nothing Then
                Dim layoutAttributes As List(Of Decimal) = Global.RnD.BusinessLayer.EF.Layout.LayoutHelpers.AdditionalMappingFields(aLayoutFields).AttributeIds
                For Each atId As Decimal In layoutAttributes
                    ' One query runs per layout attribute ID, so results follow the order of the
                    ' layout IDs and, within each ID, the order of AUSEQ.
                    allAttributes.AddRange(Session.Context.RndvScMeAu.Where(Function(aX) aX.SC = aSampleId AndAlso aX.PG = aParameterGroup AndAlso aX.PGNODE = aParameterGroupNode AndAlso aX.PA = aParameter AndAlso aX.PANODE = aParameterNode AndAlso aX.ME = aMethod AndAlso aX.MENODE = aMethodNode AndAlso aX.AU = atId).OrderBy(Function(o) o.AUSEQ).ToList())
                Next

                For Each sampleMethodAttribute In allAttributes
                    If sampleMethodAttribute.RndvAu Is Nothing Then
                        Continue For
                    End If

                    Dim OAttribute As AttributeDTO = CustomMapper.RndvScMeAu_DtoCompiled(sampleMethodAttribute)
                    OAttribute.CommentRequired = If(Session.Licenses.RnDSuiteGMP, OAttribute.CommentRequired, NullableBool.False)
                    OAttribute.Format = sampleMethodAttribute.RndvAu.FORMAT
                    OAttribute = FormatAttributeValueIfPossible(OAttribute)
                    output.Add(OAttribute)
                Next

            End If

            Return output
        End Function

        Friend Function AssignAttribute(aAttributeDTO As AttributeDTO) As AttributeDTO Implements RnD.BusinessLayer.Interfaces.Sample.ISampleParameterMethodAttributes.AssignAttribute
            ' ParentId is the sample, SecondaryParentId the method and ParentNode the method node.
            ' These and the parameter keys locate the parent method row.
            Dim OParent As Global.RnD.Model.EF.RndvScMe = Session.Context.RndvScMe.FindFast(Session.Context, aAttributeDTO.ParentId, aAttributeDTO.ParameterGroup, aAttributeDTO.ParameterGroupNode, aAttributeDTO.Parameter, aAttributeDTO.ParameterNode, aAttributeDTO.SecondaryParentId, aAttributeDTO.ParentNode)
            If OParent Is Nothing Then
                Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("MethodNotExists"))
            End If

            ' AddAttribute in the base class does the inheritance work, which ends in
            ' AddAttributeToDbSet below.
            AddAttribute(aAttributeDTO, OParent)
            ' The same DTO object that was passed in is returned.
            Return aAttributeDTO
        End Function

        Friend Overloads Sub UpdateAttribute(aAttributeDTO As AttributeDTO) Implements RnD.BusinessLayer.Interfaces.Sample.ISampleParameterMethodAttributes.UpdateAttribute
            ' The full parent key plus the attribute ID and sequence must match one existing row,
            ' or a BusinessException is thrown.
            Dim attribute As Global.RnD.Model.EF.RndvScMeAu = Session.Context.RndvScMeAu.FindFast(Session.Context, aAttributeDTO.ParentId, aAttributeDTO.ParameterGroup, aAttributeDTO.ParameterGroupNode, aAttributeDTO.Parameter, aAttributeDTO.ParameterNode, aAttributeDTO.SecondaryParentId, aAttributeDTO.ParentNode, aAttributeDTO.ID, aAttributeDTO.Sequence)
            If attribute Is Nothing Then
                Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("AttributeNotFound"))
            End If

            ' Only VALUE changes, and only on the tracked entity. Nothing here saves the context.
            attribute.VALUE = aAttributeDTO.Value
        End Sub

        Friend Overloads Sub DeleteAttribute(aAttributeDTO As AttributeDTO) Implements RnD.BusinessLayer.Interfaces.Sample.ISampleParameterMethodAttributes.DeleteAttribute
            ' The parent method must still exist before the base RemoveAttribute runs. Otherwise a
            ' MethodNotExists BusinessException is thrown.
            Dim parent As Global.RnD.Model.EF.RndvScMe = Session.Context.RndvScMe.FindFast(Session.Context, aAttributeDTO.ParentId, aAttributeDTO.ParameterGroup, aAttributeDTO.ParameterGroupNode, aAttributeDTO.Parameter, aAttributeDTO.ParameterNode, aAttributeDTO.SecondaryParentId, aAttributeDTO.ParentNode)
            If parent Is Nothing Then
                Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("MethodNotExists"))
            End If

            RemoveAttribute(aAttributeDTO)
        End Sub
#End Region

#Region "AttributeInheriter Members"
        ''' <summary>
        ''' Candidates defined on the parameter-method link are tagged ConfigurationalLink so the
        ''' base can tell them apart from method-level ones. NormalizeAttributeVersions is applied
        ''' before returning.
        ''' </summary>
        Protected Overrides Function GetLinkLevelAttributes(aConfigurationalLinkObject As Global.RnD.Model.EF.RndvPrMt) As List(Of AttributeToBeAssigned)
            Dim linkLevelAttributes As List(Of AttributeToBeAssigned) = (From atm In New Navigable.NavigableRndvPrMt(Session, aConfigurationalLinkObject, False).RndvPrMtAu() Select New AttributeToBeAssigned(atm, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList()
            NormalizeAttributeVersions(linkLevelAttributes)
            Return linkLevelAttributes
        End Function
        ''' <summary>
        ''' Candidates come straight from the method definition's attribute collection, tagged
        ''' ConfigurationalObject.
        ''' </summary>
        Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As Global.RnD.Model.EF.RndvMt) As List(Of AttributeToBeAssigned)
            Dim objectLevelAttributes As List(Of AttributeToBeAssigned) = (From atm In aConfigurationalObject.RndvMtAu Select New AttributeToBeAssigned(atm, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList()
            NormalizeAttributeVersions(objectLevelAttributes)
            Return objectLevelAttributes
        End Function
        Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As Global.RnD.Model.EF.RndvPrMt) As List(Of AttributeToBeAssigned)
            ' Only link attributes whose definition has INHERIT_AU = YES are kept. If the
            ' definition is missing, the null comparison falls back to False and the attribute is
            ' dropped.
            Dim mandatoryLinkLevelAttributes As List(Of AttributeToBeAssigned) = (From atm In New Navigable.NavigableRndvPrMt(Session, aConfigurationalLinkObject, False).RndvPrMtAu() Where If(New Navigable.NavigableRndvPrMtAu(Session, atm, False).RndvAu?.INHERIT_AU = RnD.Common.Enums.ThreeState.YES, False) Select New AttributeToBeAssigned(atm, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList()
            NormalizeAttributeVersions(mandatoryLinkLevelAttributes)
            Return mandatoryLinkLevelAttributes
        End Function
        Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As Global.RnD.Model.EF.RndvMt) As List(Of AttributeToBeAssigned)
            ' This applies the same INHERIT_AU = YES filter to the method definition's attributes,
            ' with the same False fallback when the definition is missing.
            Dim objectLevelAttributes As List(Of AttributeToBeAssigned) = (From atm In aConfigurationalObject.RndvMtAu Where If(New Navigable.NavigableRndvMtAu(Session, atm, True).RndvAu?.INHERIT_AU = RnD.Common.Enums.ThreeState.YES, False) Select New AttributeToBeAssigned(atm, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList()
            NormalizeAttributeVersions(objectLevelAttributes)
            Return objectLevelAttributes
        End Function

        Protected Overrides Function AddAttributeToDbSet(aAttributeToBeAssigned As AttributeToBeAssigned, aOperationalObject As Global.RnD.Model.EF.RndvScMe) As AttributeDTO
            ' The new row copies all seven key parts from the parent method row, so it lands under
            ' exactly that method. It also stamps the added-event description and the language
            ' delegate.
            Dim attributeEF As Global.RnD.Model.EF.RndvScMeAu = New Global.RnD.Model.EF.RndvScMeAu With {.SC = aOperationalObject.SC, .PG = aOperationalObject.PG, .PGNODE = aOperationalObject.PGNODE, .PA = aOperationalObject.PA, .PANODE = aOperationalObject.PANODE, .ME = aOperationalObject.ME, .MENODE = aOperationalObject.MENODE, .WHAT = RnD.Common.Enums.EnumExtensions.GetDescription(RnD.Common.Enums.What.WHAT_SAMPLE_METHOD_ATTRIBUTE_ADDED), .AddLanguageInstanceDelegate = AddressOf LanguageCreator.UpdateLanguageInstance}
            ' The attribute definition is fetched by ID and version and linked as the navigation,
            ' so later reads can take FORMAT from it.
            Dim attribute As Global.RnD.Model.EF.RndvAu = Session.Context.RndvAu.FindFast(Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
            attributeEF.RndvAu = attribute
            ' MapTo fills the remaining fields from the candidate. AU, AU_VERSION and VALUE are
            ' therefore only available for the translation call after this step.
            aAttributeToBeAssigned.MapTo(attributeEF)
            TrySetValueListTranslations(attributeEF.AU, attributeEF.AU_VERSION, attributeEF.VALUE, attribute.VALUE_LIST_TP, attributeEF)
            Session.Context.RndvScMeAu.AddFast(Session.Context, attributeEF)
            ' The configurational parent is recorded on the entity only after it has been added to
            ' the set.
            attributeEF.OverridableParentView = aAttributeToBeAssigned.ConfigurationalParent

            Dim instanceDTO As AttributeDTO = New AttributeDTO()
            ' A new DTO is mapped from the entity and returned to the base, separate from any
            ' caller DTO.
            CustomMapper.Map(attributeEF, instanceDTO)

            Return instanceDTO
        End Function

        ''' <summary>
        ''' The three audit hooks ignore the entity passed in and return only a fixed event
        ''' description for update, add and delete.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = RnD.Common.Enums.EnumExtensions.GetDescription(RnD.Common.Enums.What.SampleAttributeUpdated)}
        End Function
        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = RnD.Common.Enums.EnumExtensions.GetDescription(RnD.Common.Enums.What.SampleAttributeAdded)}
        End Function
        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = RnD.Common.Enums.EnumExtensions.GetDescription(RnD.Common.Enums.What.SampleAttributeDeleted)}
        End Function
        Protected Overrides Function GetSequenceNumber(aParentInstance As Global.RnD.Model.EF.RndvScMe) As Decimal

            ' Local holds tracked entities, including unsaved additions. The scope is the whole
            ' sample (SC), not just this method, so sequence numbers stay unique across the
            ' sample.
            Dim existingNotRemovedAttributes As List(Of Global.RnD.Model.EF.RndvScMeAu) = (From x As Global.RnD.Model.EF.RndvScMeAu In Session.Context.RndvScMeAu.Local Where x.SC = aParentInstance.SC).ToList()

            ' The database query repeats tracked rows that are already persisted. That duplication
            ' does not affect Max. Rows deleted in the context but not saved still count here.
            existingNotRemovedAttributes.AddRange(Session.Context.RndvScMeAu.Where(Function(aX) aX.SC = aParentInstance.SC).ToList())
            If Not existingNotRemovedAttributes.Any() Then
                Return Decimal.One
            Else
                ' For example, local AUSEQ values {4} and database values {1, 2, 3} give 4 + 1 =
                ' 5. With no rows at all the result is 1.
                Return existingNotRemovedAttributes.Select(Function(aX) aX.AUSEQ).Max() + Decimal.One
            End If

        End Function
#End Region
    End Class
End Namespace
