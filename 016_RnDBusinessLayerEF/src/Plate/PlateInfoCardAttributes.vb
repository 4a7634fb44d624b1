' Manages the attributes attached to an info card on a plate, keyed by PL, IC and ICNODE. It
' overrides the hooks of the generic AttributeInheriter base. GetAll reads the stored rows plus
' rows added but not yet saved, and turns them into DTOs. The Get*LevelAttributes overrides supply
' the base with attributes from the configurational link (RndvPltIp) and object (RndvIp).
' AddAttributeToDbSet and GetSequenceNumber create new RndvPlIcAu rows, and the Get*State
' overrides give the audit text for each kind of change.
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Modularization
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Plate
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Data.Entity
Namespace Plate
Public Class PlateInfoCardAttributes
    Inherits AttributeInheriter(Of RndvPlIcAu, RndvPlIc, RndvPltIp, RndvIp)
    Implements IPlateInfoCardAttributes

    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Stored rows come first, ordered by AUSEQ. Entities still in the Added state are appended
    ''' after them in change-tracker order, so unsaved attributes appear before SaveChanges. The
    ''' database query does not return Added entities, so the two sets don't overlap.
    ''' </summary>
    Friend Overloads Function GetAll(aParentId As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal) As IEnumerable(Of AttributeDTO) Implements IPlateInfoCardAttributes.GetAll
        Dim attributes As New List(Of AttributeDTO)
        Dim plInfoCardAttributes As List(Of RndvPlIcAu) = (From i In Session.Context.RndvPlIcAu
                                                           Where (i.PL = aParentId) AndAlso
                                                               (i.IC = aInfoCardId) AndAlso
                                                               (i.ICNODE = aInfoCardNode)
                                                           Order By i.AUSEQ).ToList()

        plInfoCardAttributes.AddRange(From x In Session.Context.ChangeTracker.Entries(Of RndvPlIcAu)()
                                      Where (x.State = EntityState.Added) AndAlso
                                      (x.Entity.PL = aParentId) AndAlso
                                      (x.Entity.IC = aInfoCardId) AndAlso
                                      (x.Entity.ICNODE = aInfoCardNode)
                                      Select x.Entity)
        For Each i As RndvPlIcAu In plInfoCardAttributes
            ' Rows with no RndvAu are skipped, because the loop reads RndvAu.FORMAT.
            If i.RndvAu IsNot Nothing Then
                Dim attribute As AttributeDTO = CustomMapper.RndvPlIcAu_DtoCompiled(i)
                ' CommentRequired is kept only when the RnDSuiteGMP license is on; otherwise it is
                ' cleared to NullableBool.Nothing.
                attribute.CommentRequired = If(Session.Licenses.RnDSuiteGMP, attribute.CommentRequired, NullableBool.Nothing)
                attribute.Format = i.RndvAu.FORMAT
                ' The call returns a DTO, which replaces the local variable, so that result is
                ' what gets added.
                attribute = FormatAttributeValueIfPossible(attribute)
                attributes.Add(attribute)
            End If
        Next

        ' Value lists are filled once for the whole result, after every DTO is built.
        FillValueList(attributes.AsQueryable())

        Return attributes
    End Function

    ''' <summary>
    ''' Reads the link's RndvPltIpAu through the navigable wrapper and tags each entry with the
    ''' ConfigurationalLink level. Every list-building override here runs NormalizeAttributeVersions
    ''' before returning.
    ''' </summary>
    Protected Overrides Function GetLinkLevelAttributes(aConfigurationalLinkObject As RndvPltIp) As List(Of AttributeToBeAssigned)
        Dim lLinkLevelAttributes As IEnumerable(Of RndvPltIpAu) = (New Navigable.NavigableRndvPltIp(Session, aConfigurationalLinkObject, False)).RndvPltIpAu
        Dim attributes As List(Of AttributeToBeAssigned) = (From x In lLinkLevelAttributes Select New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList
        NormalizeAttributeVersions(attributes)
        Return attributes
    End Function

    ''' <summary>
    ''' Object-level entries come straight from the RndvIpAu navigation collection and are tagged
    ''' ConfigurationalObject.
    ''' </summary>
    Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As RndvIp) As List(Of AttributeToBeAssigned)
        Dim lObjectLevelAttributes As ICollection(Of RndvIpAu) = aConfigurationalObject.RndvIpAu
        Dim attributes As List(Of AttributeToBeAssigned) = (From x In lObjectLevelAttributes Select New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList
        NormalizeAttributeVersions(attributes)
        Return attributes
    End Function

    ''' <summary>
    ''' Keeps only link attributes whose RndvAu has INHERIT_AU = Yes. If ?. yields Nothing because
    ''' RndvAu is missing, If(..., False) excludes that row.
    ''' </summary>
    Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As RndvPltIp) As List(Of AttributeToBeAssigned)
        Dim lLinkLevelAttributes As IEnumerable(Of RndvPltIpAu) = (From x In (New Navigable.NavigableRndvPltIp(Session, aConfigurationalLinkObject, False)).RndvPltIpAu
                                                                   Where If(New Navigable.NavigableRndvPltIpAu(Session, x, False).RndvAu?.INHERIT_AU = ThreeState.Yes, False))
        Dim attributes As List(Of AttributeToBeAssigned) = (From x In lLinkLevelAttributes Select New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList
        NormalizeAttributeVersions(attributes)
        Return attributes
    End Function

    ''' <summary>
    ''' Same filter as the link-level version, applied to the object's RndvIpAu.
    ''' </summary>
    Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As RndvIp) As List(Of AttributeToBeAssigned)
        Dim lObjectLevelAttributes As IEnumerable(Of RndvIpAu) = (From x In aConfigurationalObject.RndvIpAu
                                                                  Where If(New Navigable.NavigableRndvIpAu(Session, x, False).RndvAu?.INHERIT_AU = ThreeState.Yes, False))
        Dim attributes As List(Of AttributeToBeAssigned) = (From x In lObjectLevelAttributes Select New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList
        NormalizeAttributeVersions(attributes)
        Return attributes
    End Function

    ''' <summary>
    ''' The new row takes its key from the parent info card and gets the creation audit text. RndvAu
    ''' is resolved by Id and Version before MapTo copies the remaining values.
    ''' OverridableParentView is set after the row is registered with AddFast. The caller receives a
    ''' freshly mapped DTO, not the entity.
    ''' </summary>
    Protected Overrides Function AddAttributeToDbSet(aAttributeToBeAssigned As AttributeToBeAssigned, aOperationalObject As RndvPlIc) As AttributeDTO
        Dim lNewAttributeEF = New RndvPlIcAu With {.PL = aOperationalObject.PL, .IC = aOperationalObject.IC, .ICNODE = aOperationalObject.ICNODE, .WHAT = What.CreateInfoCAttribution.GetDescription}
        lNewAttributeEF.RndvAu = Session.Context.RndvAu.FindFast(Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
        aAttributeToBeAssigned.MapTo(lNewAttributeEF)
        Session.Context.RndvPlIcAu.AddFast(Session.Context, lNewAttributeEF)
        lNewAttributeEF.OverridableParentView = aAttributeToBeAssigned.ConfigurationalParent
        Dim NewAttributeContainer As New AttributeDTO
        RnD.BusinessLayer.EF.Common.CustomMapper.Map(lNewAttributeEF, NewAttributeContainer)
        Return NewAttributeContainer
    End Function

    ''' <summary>
    ''' None of the three state overrides reads aEntityObject; each returns a fixed What
    ''' description.
    ''' </summary>
    Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails With {.What = What.AttributeUpdated.GetDescription}
    End Function

    Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails With {.What = What.CreateInfoCAttribution.GetDescription}
    End Function

    Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
        Return New AttributeAuditDetails With {.What = What.DeleteInfoCAttribution.GetDescription}
    End Function

    ''' <summary>
    ''' Combines tracked rows (Local, which includes Added) with stored rows, so unsaved additions
    ''' count. A row present in both lists is counted twice, which does not change Max. For example,
    ''' AUSEQ values 1, 2 and 5 give 6, and no rows gives 1.
    ''' </summary>
    Protected Overrides Function GetSequenceNumber(aParentInstance As RndvPlIc) As Decimal
        Dim plInfoCardAttributes As List(Of RndvPlIcAu) = (From x In Session.Context.RndvPlIcAu.Local
                                                           Where (x.PL = aParentInstance.PL) AndAlso
                                                                  (x.IC = aParentInstance.IC) AndAlso
                                                                  (x.ICNODE = aParentInstance.ICNODE)).ToList()

        plInfoCardAttributes.AddRange((From x In Session.Context.RndvPlIcAu Where (x.PL = aParentInstance.PL) AndAlso
                                       (x.IC = aParentInstance.IC) AndAlso
                                       (x.ICNODE = aParentInstance.ICNODE)).ToList())

        If Not (plInfoCardAttributes.Any()) Then Return 1
        Return plInfoCardAttributes.Max(Function(aX) aX.AUSEQ) + 1
    End Function

End Class
End Namespace
