' Manages the attributes attached to one worksheet info card node, identified by the WS, IC and
' ICNODE key, as a specialisation of the generic AttributeInheriter base. GetAll reads a node's
' attributes as DTOs, including rows added in the current context but not yet saved. The protected
' overrides give the base class the attribute lists at configurational link level and at
' configurational object level, either all of them or only those whose definition has INHERIT_AU
' set to Yes. They also create the new per-node records, supply the audit descriptions and compute
' the next sequence number.
Imports System.Data.Entity
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces.Worksheet
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Common

Namespace Worksheet
    Public Class WorksheetInfoCardAttributes
        Inherits AttributeInheriter(Of RndvWsIcAu, RndvWsIc, RndvWtIp, RndvIp)
        Implements IWorkSheetInfoCardAttributes

        Public Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Entity Framework queries against a DbSet go to the database, so unsaved Added entries
        ''' are appended from the change tracker. Those appended rows come after the AUSEQ-ordered
        ''' rows and are not sorted themselves. Rows without a loaded attribute definition are
        ''' skipped entirely.
        ''' </summary>
        Friend Shadows Function GetAll(aParentId As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal) As IEnumerable(Of AttributeDTO) Implements IWorkSheetInfoCardAttributes.GetAll
            Dim lResult = New List(Of AttributeDTO)
            Dim lWorksheetInfoCardAttributeCollection As List(Of RndvWsIcAu) = Session.Context.RndvWsIcAu _
                .Where(Function(i) i.WS = aParentId AndAlso i.IC = aInfoCardId AndAlso i.ICNODE = aInfoCardNode).OrderBy(Function(o) o.AUSEQ).ToList()

            lWorksheetInfoCardAttributeCollection.AddRange(Session.Context.ChangeTracker.Entries(Of RndvWsIcAu)().Where(Function(x) x.State = EntityState.Added AndAlso x.Entity.WS = aParentId AndAlso x.Entity.IC = aInfoCardId AndAlso x.Entity.ICNODE = aInfoCardNode).Select(Function(x) x.Entity))

            For Each lWorksheetInfoCardAttribute In lWorksheetInfoCardAttributeCollection
                If lWorksheetInfoCardAttribute.RndvAu IsNot Nothing Then
                    Dim lDtoWorksheetIcAttribute = CustomMapper.RndvWsIcAu_DtoCompiled.Invoke(lWorksheetInfoCardAttribute)
                    ' Without the GMP license the stored CommentRequired flag is ignored and
                    ' always reported as False.
                    lDtoWorksheetIcAttribute.CommentRequired = If(Session.Licenses.RnDSuiteGMP, lDtoWorksheetIcAttribute.CommentRequired, NullableBool.False)
                    ' Format comes from the attribute definition, not the mapped row, and is set
                    ' before FormatAttributeValueIfPossible so that call sees it.
                    lDtoWorksheetIcAttribute.Format = lWorksheetInfoCardAttribute.RndvAu.FORMAT
                    lDtoWorksheetIcAttribute = FormatAttributeValueIfPossible(lDtoWorksheetIcAttribute)
                    lResult.Add(lDtoWorksheetIcAttribute)
                End If
            Next
            ' Value lists are filled once for the whole result after all DTOs are built.
            FillValueList(lResult)

            Return lResult
        End Function

        ''' <summary>
        ''' Every attribute on the link is tagged as ConfigurationalLink level, and then its
        ''' versions are normalized.
        ''' </summary>
        Protected Overrides Function GetLinkLevelAttributes(aConfigurationalLinkObject As RndvWtIp) As List(Of AttributeToBeAssigned)
            Dim lResult = New NavigableRndvWtIp(Session, aConfigurationalLinkObject, False).RndvWtIpAu _
                .Select(Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)) _
                .ToList()
            NormalizeAttributeVersions(lResult)
            Return lResult
        End Function

        Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As RndvIp) As List(Of AttributeToBeAssigned)
            Dim lResult = aConfigurationalObject.RndvIpAu _
                .Select(Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)) _
                .ToList()
            NormalizeAttributeVersions(lResult)
            Return lResult
        End Function

        ''' <summary>
        ''' Only link attributes whose definition has INHERIT_AU = Yes count as mandatory. When the
        ''' definition is Nothing, the ?. comparison yields Nothing, which the Where treats as
        ''' False, so those rows are excluded.
        ''' </summary>
        Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As RndvWtIp) As List(Of AttributeToBeAssigned)
            Dim lMandatoryAttributesAtLinkLevel = New NavigableRndvWtIp(Session, aConfigurationalLinkObject, False).RndvWtIpAu _
                .Where(Function(x) New NavigableRndvWtIpAu(Session, x, False).RndvAu?.INHERIT_AU = ThreeState.Yes) _
                .Select(Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)) _
                .ToList()
            NormalizeAttributeVersions(lMandatoryAttributesAtLinkLevel)

            Return lMandatoryAttributesAtLinkLevel
        End Function

        ''' <summary>
        ''' This is the object-level counterpart of the mandatory link filter. It reads RndvIpAu
        ''' directly from the object but resolves each definition through NavigableRndvIpAu.
        ''' </summary>
        Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As RndvIp) As List(Of AttributeToBeAssigned)
            Dim lMandatoryAttributes = aConfigurationalObject.RndvIpAu _
                .Where(Function(x) New NavigableRndvIpAu(Session, x, False).RndvAu?.INHERIT_AU = ThreeState.Yes) _
                .Select(Function(x) New AttributeToBeAssigned(x, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)) _
                .ToList()
            NormalizeAttributeVersions(lMandatoryAttributes)

            Return lMandatoryAttributes
        End Function

        Protected Overrides Function AddAttributeToDbSet(aAttributeToBeAssigned As AttributeToBeAssigned, aOperationalObject As RndvWsIc) As AttributeDTO
            ' The new row takes its key from the operational info card node, so it belongs to
            ' exactly that WS/IC/ICNODE.
            Dim lNewRec = New RndvWsIcAu With {.WS = aOperationalObject.WS, .IC = aOperationalObject.IC, .ICNODE = aOperationalObject.ICNODE, .WHAT = What.WorksheetInfocardAttribute.GetDescription, .AddLanguageInstanceDelegate = AddressOf LanguageCreator.UpdateLanguageInstance}
            ' A definition must exist for this Id and Version, because its VALUE_LIST_TP is
            ' dereferenced below.
            Dim lParentData As RndvAu = Session.Context.RndvAu.FindFast(Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
            lNewRec.RndvAu = lParentData

            ' MapTo must run before TrySetValueListTranslations, which reads the AU, AU_VERSION
            ' and VALUE that it fills in.
            aAttributeToBeAssigned.MapTo(lNewRec)
            TrySetValueListTranslations(lNewRec.AU, lNewRec.AU_VERSION, lNewRec.VALUE, lParentData.VALUE_LIST_TP, lNewRec)

            Session.Context.RndvWsIcAu.AddFast(Session.Context, lNewRec)
            ' The configurational parent is attached after the row is added, and the returned DTO
            ' is mapped from the finished row.
            lNewRec.OverridableParentView = aAttributeToBeAssigned.ConfigurationalParent
            Dim lResult = New AttributeDTO
            CustomMapper.Map(lNewRec, lResult)
            Return lResult
        End Function

        ''' <summary>
        ''' Each audit hook returns only a What description. The entity argument is not inspected.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails With {.What = What.WorksheetInfocardAttributeValueChanged.GetDescription}
        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails With {.What = What.WorksheetInfocardAttribute.GetDescription}
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails With {.What = What.WorksheetInfocardAttributeDeleted.GetDescription}
        End Function


        ''' <summary>
        ''' Rows tracked in Local, including unsaved ones, are combined with the database rows, so
        ''' one row can appear twice. That duplication does not change the Max. For example,
        ''' existing AUSEQ values 1, 2 and 5 give 6, and a node with no rows gives 1.
        ''' </summary>
        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvWsIc) As Decimal
            Dim lExistingAttribute = Session.Context.RndvWsIcAu.Local.Where(Function(x) x.WS = aParentInstance.WS AndAlso
                                                                                        x.IC = aParentInstance.IC AndAlso
                                                                                        x.ICNODE = aParentInstance.ICNODE).ToList
            lExistingAttribute.AddRange(Session.Context.RndvWsIcAu.Where(Function(x) x.WS = aParentInstance.WS AndAlso
                                                                                     x.IC = aParentInstance.IC AndAlso
                                                                          x.ICNODE = aParentInstance.ICNODE).ToList)
            If Not lExistingAttribute.Any Then
                Return 1
            End If
            Return lExistingAttribute.Select(Function(aX) aX.AUSEQ).Max + 1
        End Function

    End Class

End Namespace
