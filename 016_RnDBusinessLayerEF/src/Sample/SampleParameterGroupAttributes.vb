' Reads, adds, updates and removes the attributes attached to one parameter group of a sample, and
' creates a new group's attributes from its configuration. Reads combine rows already in the
' database with rows added to the Entity Framework change tracker but not yet saved, so unsaved
' additions show up as DTOs. Creation starts from the group's parameter pool and, when a template
' sequence is given, from the template link. The overrides below tell the inherited attribute
' logic which attributes each level provides, how to build a new row, how to number it and which
' audit text to record.
Imports System.Data.Entity
Imports AutoMapper
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample
Public Class SampleParameterGroupAttributes
    Inherits AttributeInheriter(Of RndvScPgAu, RndvScPg, RndvStPp, RndvPp)
    Implements ISampleParameterGroupAttributes

    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Friend Function GetAll(ByVal aSampleId As Decimal, ByVal aParameterGroup As Decimal, ByVal aParameterGroupNode As Decimal) As IEnumerable(Of AttributeDTO) Implements ISampleParameterGroupAttributes.GetAll
        Dim result = New List(Of AttributeDTO)()
        ' A query on the DbSet only returns saved rows, ordered by AUSEQ; unsaved rows are added
        ' next.
        Dim atts As New List(Of RndvScPgAu)(Session.Context.RndvScPgAu.Where(Function(i) i.SC = aSampleId AndAlso i.PG = aParameterGroup AndAlso i.PGNODE = aParameterGroupNode).OrderBy(Function(o) o.AUSEQ))

        ' Rows in the Added state are not in the database yet, so they cannot appear twice. They
        ' are appended after the ordered rows, unsorted.
        atts.AddRange(Session.Context.ChangeTracker.Entries(Of RndvScPgAu).Where(Function(x) x.State = EntityState.Added AndAlso x.Entity.SC = aSampleId AndAlso x.Entity.PG = aParameterGroup AndAlso x.Entity.PGNODE = aParameterGroupNode).[Select](Function(x) x.Entity))
        For Each att As RndvScPgAu In atts
            ' Rows whose attribute definition is not loaded are left out of the result.
            If att.RndvAu IsNot Nothing Then
                Dim dto As AttributeDTO = CustomMapper.RndvScPgAu_DtoCompiled.Invoke(att)
                ' Without the GMP license, CommentRequired is always False, whatever was mapped.
                dto.CommentRequired = If(Session.Licenses.RnDSuiteGMP, dto.CommentRequired, NullableBool.False)
                dto.Format = att.RndvAu.FORMAT
                dto = FormatAttributeValueIfPossible(dto)
                result.Add(dto)
            End If
        Next

        FillValueList(result)

        Return result
    End Function

    Public Function AssignAttribute(ByVal aAttributeDTO As AttributeDTO) As AttributeDTO Implements ISampleParameterGroupAttributes.AssignAttribute
        ' ParentId, SecondaryParentId and ParentNode name the sample, the parameter group and the
        ' group node, in that order, as in the lookup in InitAndSaveParameterGroupAttributes. The
        ' method returns the caller's own DTO instance.
        Dim lSampleParameterGroup = Session.Context.RndvScPg.FindFast(Session.Context, aAttributeDTO.ParentId, aAttributeDTO.SecondaryParentId, aAttributeDTO.ParentNode)
        If lSampleParameterGroup Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("NoParameterGroup")))
        End If
        AddAttribute(aAttributeDTO, lSampleParameterGroup)
        Return aAttributeDTO
    End Function

    Public Sub DeleteAttribute(ByVal aAttributeDTO As AttributeDTO) Implements ISampleParameterGroupAttributes.DeleteAttribute
        ' Only the parent group is checked before removal. The error text reuses the
        ' attribute-missing message with the DTO's ShortDescription.
        Dim lSampleParameterGroup = Session.Context.RndvScPg.FindFast(Session.Context, aAttributeDTO.ParentId, aAttributeDTO.SecondaryParentId, aAttributeDTO.ParentNode)
        If lSampleParameterGroup Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("NoParameterGroupAttribute"), aAttributeDTO.ShortDescription))
        End If
        RemoveAttribute(aAttributeDTO)
    End Sub

    Public Sub UpdateAttribute(ByVal aAttributeDTO As AttributeDTO) Implements ISampleParameterGroupAttributes.UpdateAttribute
        ' The row is found by its full key: sample, group, node, attribute id and sequence.
        Dim lSampleParameterGroupAttribute = Session.Context.RndvScPgAu.FindFast(Session.Context, aAttributeDTO.ParentId, aAttributeDTO.SecondaryParentId, aAttributeDTO.ParentNode, aAttributeDTO.ID, aAttributeDTO.Sequence)
        If lSampleParameterGroupAttribute Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("NoParameterGroupAttribute"), aAttributeDTO.ShortDescription))
        End If

        ' Only VALUE changes. Nothing is saved here; the change stays in the context until it is
        ' saved.
        lSampleParameterGroupAttribute.VALUE = aAttributeDTO.Value

    End Sub

    Friend Function InitAndSaveParameterGroupAttributes(ByVal aParameterGroup As ParameterGroupStub) As IEnumerable(Of AttributeDTO)
        ' A negative group number returns an empty list without any database lookup.
        If (aParameterGroup.ParameterGroup < 0) Then
            Return New List(Of AttributeDTO)()
        End If
        Dim lParameterGroup = Session.Context.RndvScPg.FindFast(Session.Context, aParameterGroup.SampleId, aParameterGroup.ParameterGroup, aParameterGroup.ParameterGroupNode)
        ' The pool is found through the group's own pool id, pool version and five context keys.
        Dim lParameterPool = Session.Context.RndvPp.FindFast(Session.Context, lParameterGroup.PG, lParameterGroup.PP_VERSION, lParameterGroup.CONTEXT, lParameterGroup.CONTEXT_KEY1, lParameterGroup.CONTEXT_KEY2, lParameterGroup.CONTEXT_KEY3, lParameterGroup.CONTEXT_KEY4, lParameterGroup.CONTEXT_KEY5)
        Dim parameterGroupStructure As RndvStPp = Nothing
        ' The template link is only looked up when a sequence is given; otherwise Nothing is
        ' passed on.
        If aParameterGroup.Sequence IsNot Nothing Then
            parameterGroupStructure = Session.Context.RndvStPp.FindFast(Session.Context, aParameterGroup.Template, aParameterGroup.TemplateVersion, lParameterPool.PP, lParameterPool.CONTEXT, lParameterPool.CONTEXT_KEY1, lParameterPool.CONTEXT_KEY2, lParameterPool.CONTEXT_KEY3, lParameterPool.CONTEXT_KEY4, lParameterPool.CONTEXT_KEY5, aParameterGroup.Sequence)
        End If
        Return PopulateAttributesFor(lParameterGroup, lParameterPool, parameterGroupStructure, Nothing)
    End Function

    Protected Overrides Function GetLinkLevelAttributes(ByVal aConfigurationalLinkObject As RndvStPp) As List(Of AttributeToBeAssigned)
        Dim result = (From x In (New NavigableRndvStPp(Session, aConfigurationalLinkObject, True)).RndvStPpAu
                Select New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList()
        NormalizeAttributeVersions(result)
        Return result.ToList()
    End Function

    Protected Overrides Function GetObjectLevelAttributes(ByVal aConfigurationalObject As RndvPp) As List(Of AttributeToBeAssigned)
        Dim result = (From x In aConfigurationalObject.RndvPpAu
                Select New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList()
        NormalizeAttributeVersions(result)
        Return result
    End Function

    Protected Overrides Function GetMandatoryLinkLevelAttributes(ByVal aConfigurationalLinkObject As RndvStPp) As List(Of AttributeToBeAssigned)
        ' Mandatory means the attribute definition has INHERIT_AU set to Yes. If the definition is
        ' missing, the ?. comparison gives Nothing, which the If turns into False, so the
        ' attribute is left out.
        Dim result = (From x In (New NavigableRndvStPp(Session, aConfigurationalLinkObject, True)).RndvStPpAu
                Where If(New NavigableRndvStPpAu(Session, x, False).RndvAu?.INHERIT_AU = ThreeState.Yes, False)
                Select New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList()
        NormalizeAttributeVersions(result)
        Return result.ToList()
    End Function

    Protected Overrides Function GetMandatoryObjectLevelAttributes(ByVal aConfigurationalObject As RndvPp) As List(Of AttributeToBeAssigned)
        ' Same rule as the link level, applied to the pool's own attribute rows.
        Dim result = (From x In aConfigurationalObject.RndvPpAu
                Where If(New NavigableRndvPpAu(Session, x, False).RndvAu?.INHERIT_AU = ThreeState.Yes, False)
                Select New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList()
        NormalizeAttributeVersions(result)
        Return result
    End Function

    Protected Overrides Function AddAttributeToDbSet(ByVal aAttributeToBeAssigned As AttributeToBeAssigned, ByVal aOperationalObject As RndvScPg) As AttributeDTO
        ' The new row takes its key from the operational group (sample, group, node). It is given
        ' the audit text for setting a sample parameter group attribute.
        Dim sampleParamAttr = New RndvScPgAu() With {.SC = aOperationalObject.SC, .PG = aOperationalObject.PG, .PGNODE = aOperationalObject.PGNODE, .WHAT = EnumExtensions.GetDescription(What.SetSampleParameterGroupAttribute), .AddLanguageInstanceDelegate = AddressOf LanguageCreator.UpdateLanguageInstance}
        Dim rndvAu As RndvAu = Session.Context.RndvAu.FindFast(Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
        sampleParamAttr.RndvAu = rndvAu
        ' The assignment's data must be copied onto the row before the value-list translations,
        ' which read AU, AU_VERSION and VALUE from it.
        aAttributeToBeAssigned.MapTo(sampleParamAttr)
        TrySetValueListTranslations(sampleParamAttr.AU, sampleParamAttr.AU_VERSION, sampleParamAttr.VALUE, rndvAu.VALUE_LIST_TP, sampleParamAttr)
        Session.Context.RndvScPgAu.AddFast(Session.Context, sampleParamAttr)
        ' The configurational parent is recorded after the row has been added to the set.
        sampleParamAttr.OverridableParentView = aAttributeToBeAssigned.ConfigurationalParent
        Dim result = New AttributeDTO()
        ' The returned DTO is a new object mapped from the entity, not the entity itself.
        CustomMapper.Map(sampleParamAttr, result)
        Return result
    End Function

    Protected Friend Overrides Function GetUpdatedState(ByVal aEntityObject As Object) As AttributeAuditDetails
        ' The three state methods differ only in the audit text; the entity argument is not used.
        Return New AttributeAuditDetails() With {.What = EnumExtensions.GetDescription(What.UpdateSampleParameterGroupAttribute)}
    End Function

    Protected Friend Overrides Function GetAddedState(ByVal aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails() With {.What = EnumExtensions.GetDescription(What.AddSampleParameterGroupAttribute)}
    End Function

    Protected Friend Overrides Function GetDeletedState(ByVal aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails() With {.What = EnumExtensions.GetDescription(What.DeleteSampleParameterGroupAttribute)}
    End Function

    ''' <summary>
    ''' The next sequence number is one above the highest AUSEQ across all attributes of the whole
    ''' sample, not just this group. Existing values 1 and 3 give 4, and no attributes at all gives
    ''' 1.
    ''' </summary>
    Protected Overrides Function GetSequenceNumber(ByVal aParentInstance As RndvScPg) As Decimal
        Dim parentAttributes As List(Of RndvScPgAu) = Nothing
        ' Local holds tracked rows, including unsaved ones, so new rows in this session are
        ' counted. The database query adds saved rows. A row found in both only repeats a value,
        ' which does not change the maximum.
        parentAttributes = Session.Context.RndvScPgAu.Local.Where(Function(aX) aX.SC = aParentInstance.SC).ToList()
        parentAttributes.AddRange(Session.Context.RndvScPgAu.Where(Function(aX) aX.SC = aParentInstance.SC).ToList())
        If (Not parentAttributes.Any()) Then
            Return 1
        End If
        Return parentAttributes.Select(Function(aX) aX.AUSEQ).Max() + 1
    End Function
End Class
End Namespace
