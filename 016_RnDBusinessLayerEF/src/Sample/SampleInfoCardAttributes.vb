' Manages the attributes attached to a sample info card, where each row is keyed by SC, IC and
' ICNODE, building on AttributeInheriter with link records (RndvStIp) and configurational objects
' (RndvIp) as the sources of attributes. GetAll reads saved rows and adds rows that are still
' pending insertion in the change tracker, then maps them to DTOs. The overrides give the base
' class what it needs: candidate attributes at link and object level, a new row for each
' assignment, the next sequence number, and the audit text for each kind of change. The public
' interface methods look up the parent or the row by key and throw BusinessException when it is
' missing. They then hand off to the base AddAttribute or RemoveAttribute, or set VALUE directly.
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample

    Public Class SampleInfoCardAttributes
        Inherits AttributeInheriter(Of RndvScIcAu, RndvScIc, RndvStIp, RndvIp)

        Implements ISampleInfoCardAttributes

        Public Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub


        ''' <summary>
        ''' The method retrieves all attributes of the given sample info card, including the ones added but not yet saved
        ''' </summary>
        Friend Function [GetAll](aParentId As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal) As IEnumerable(Of AttributeDTO)

            ' The query is deferred, so it runs against the database only when it is materialised
            ' below.
            Dim lSql As IQueryable(Of RndvScIcAu) = _
                Session.Context.RndvScIcAu.Where( _
                    Function(i) _
                        i.SC = aParentId _
                        AndAlso i.IC = aInfoCardId _
                        AndAlso i.ICNODE = aInfoCardNode)


            ' Saved rows come back in AUSEQ order. The Added entries appended next are not
            ' re-sorted, so unsaved attributes always come last. A database query does not return
            ' Added entities, so they are not duplicated.
            Dim lList As List(Of RndvScIcAu) = lSql.OrderBy(Function(o) o.AUSEQ).ToList()

            lList.AddRange(Session.Context.ChangeTracker.Entries(Of RndvScIcAu)().Where(Function(x) x.State = EntityState.Added AndAlso x.Entity.SC = aParentId AndAlso x.Entity.IC = aInfoCardId AndAlso x.Entity.ICNODE = aInfoCardNode).Select(Function(x) x.Entity))

            Dim result As New List(Of AttributeDTO)

            For Each lItem As RndvScIcAu In lList
                ' A row without a loaded attribute definition is dropped, because its format and
                ' mapped fields depend on that definition.
                If Not lItem.RndvAu Is Nothing Then
                    Dim lRecord As AttributeDTO = CustomMapper.RndvScIcAu_DtoCompiled.Invoke(lItem)
                    ' The stored CommentRequired flag is kept only when the GMP license is active.
                    ' Otherwise it becomes Undefined.
                    lRecord.CommentRequired = If(Session.Licenses.RnDSuiteGMP, lRecord.CommentRequired, NullableBool.Undefined)
                    ' Format must be set before FormatAttributeValueIfPossible runs. The returned
                    ' record replaces the mapped one.
                    lRecord.Format = lItem.RndvAu.FORMAT
                    lRecord = FormatAttributeValueIfPossible(lRecord)
                    result.Add(lRecord)
                End If
            Next

            ' Added ValueList text in selected locale
            FillValueList(result)

            Return result
        End Function

        ''' <summary>
        ''' The explicit interface member forwards to the Friend GetAll, so both entry points give
        ''' the same result.
        ''' </summary>
        Private Function ISampleInfoCardAttributes_GetAll(aParentId As Decimal, aInfoCardId As Decimal, aInfoCardNode As Decimal) As IEnumerable(Of AttributeDTO) Implements ISampleInfoCardAttributes.GetAll
            Return GetAll(aParentId, aInfoCardId, aInfoCardNode)
        End Function

#Region "Implemented AttributeInheriter Methods"

        ''' <summary>
        ''' Every attribute on the link record becomes a candidate tagged with ConfigurationalLink
        ''' level, after version normalisation.
        ''' </summary>
        Protected Overrides Function GetLinkLevelAttributes(aConfigurationalLinkObject As RndvStIp) As List(Of AttributeInheriter(Of RndvScIcAu, RndvScIc, RndvStIp, RndvIp).AttributeToBeAssigned)
            Dim lLinkLevelAttributes = (From pa In (New NavigableRndvStIp(Session, aConfigurationalLinkObject, False)).RndvStIpAu
                 Select New AttributeToBeAssigned(pa, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList()

            NormalizeAttributeVersions(lLinkLevelAttributes)

            Return lLinkLevelAttributes
        End Function

        ''' <summary>
        ''' The same as the link-level list, but taken straight from the configurational object's
        ''' RndvIpAu and tagged ConfigurationalObject.
        ''' </summary>
        Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As RndvIp) As List(Of AttributeInheriter(Of RndvScIcAu, RndvScIc, RndvStIp, RndvIp).AttributeToBeAssigned)
            Dim lLinkLevelAttributes = (From pa In aConfigurationalObject.RndvIpAu
                 Select New AttributeToBeAssigned(pa, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList()

            NormalizeAttributeVersions(lLinkLevelAttributes)

            Return lLinkLevelAttributes
        End Function

        ''' <summary>
        ''' Only link attributes whose definition has INHERIT_AU = Yes are kept. When the definition
        ''' is Nothing, the null-conditional comparison gives Nothing, which Where treats as false,
        ''' so the attribute is excluded.
        ''' </summary>
        Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As RndvStIp) As List(Of AttributeInheriter(Of RndvScIcAu, RndvScIc, RndvStIp, RndvIp).AttributeToBeAssigned)

            Dim lLinkLevelAttributes = (From pa In (New NavigableRndvStIp(Session, aConfigurationalLinkObject, False)).RndvStIpAu
                 Where (New NavigableRndvStIpAu(Session, pa, False)).RndvAu?.INHERIT_AU = ThreeState.Yes
                 Select New AttributeToBeAssigned(pa, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalLink)).ToList()


            NormalizeAttributeVersions(lLinkLevelAttributes)

            Return lLinkLevelAttributes

        End Function

        ''' <summary>
        ''' The object-level counterpart of the mandatory filter, with the same handling of a
        ''' missing definition.
        ''' </summary>
        Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As RndvIp) As List(Of AttributeInheriter(Of RndvScIcAu, RndvScIc, RndvStIp, RndvIp).AttributeToBeAssigned)

            Dim lLinkLevelAttributes = (From pa In aConfigurationalObject.RndvIpAu
                 Where (New NavigableRndvIpAu(Session, pa, False)).RndvAu?.INHERIT_AU = ThreeState.Yes
                 Select New AttributeToBeAssigned(pa, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList()


            NormalizeAttributeVersions(lLinkLevelAttributes)

            Return lLinkLevelAttributes

        End Function

        ''' <summary>
        ''' Builds the row for the operational info card and adds it to the context without saving.
        ''' The attribute definition must exist for the given id and version, because its
        ''' VALUE_LIST_TP is read directly.
        ''' </summary>
        Protected Overrides Function AddAttributeToDbSet(aAttributeToBeAssigned As AttributeToBeAssigned, aOperationalObject As RndvScIc) As AttributeDTO

            Dim lRecord = New RndvScIcAu() With {
                                                    .SC = aOperationalObject.SC,
                                                    .IC = aOperationalObject.IC,
                                                    .ICNODE = aOperationalObject.ICNODE,
                                                    .WHAT = What.AssignSampleAttribute.GetDescription(),
                                                    .AddLanguageInstanceDelegate = AddressOf LanguageCreator.UpdateLanguageInstance
                                                }

            Dim lRndvAu = Session.Context.RndvAu.FindFast(Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
            lRecord.RndvAu = lRndvAu

            ' MapTo fills AU, AU_VERSION and VALUE, and the translation lookup next reads those
            ' fields, so the order matters.
            aAttributeToBeAssigned.MapTo(lRecord)

            TrySetValueListTranslations(lRecord.AU, lRecord.AU_VERSION, lRecord.VALUE, lRndvAu.VALUE_LIST_TP, lRecord)

            Session.Context.RndvScIcAu.AddFast(Session.Context, lRecord)

            lRecord.OverridableParentView = aAttributeToBeAssigned.ConfigurationalParent

            ' The caller receives a fresh DTO mapped from the new row, not the object passed in.
            Dim lResult As New AttributeDTO
            CustomMapper.Map(lRecord, lResult)

            Return lResult
        End Function

        ''' <summary>
        ''' Each audit method returns only a What description, whatever entity it is given: edit for
        ''' updates, assign for additions, unassign for deletions.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails

            Dim lResult = New AttributeAuditDetails With {
                    .What = What.EditSampleAttributeValue.GetDescription()
                    }

            Return lResult
        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails

            Dim lResult = New AttributeAuditDetails With {
                    .What = What.AssignSampleAttribute.GetDescription()
                    }

            Return lResult
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails

            Dim lResult = New AttributeAuditDetails With {
                    .What = What.UnassignSampleAttribute.GetDescription()
                    }

            Return lResult
        End Function

        ''' <summary>
        ''' Next AUSEQ for the info card. The local cache supplies unsaved rows, and the query
        ''' supplies saved ones. A row present in both only repeats a value, which does not change
        ''' Max.
        ''' </summary>
        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvScIc) As Decimal

            Dim lResult As Decimal
            Dim lAttributeList As List(Of RndvScIcAu) = Session.Context.RndvScIcAu.Local.Where(Function(X) X.SC = aParentInstance.SC AndAlso X.IC = aParentInstance.IC AndAlso X.ICNODE = aParentInstance.ICNODE).ToList()
            lAttributeList.AddRange(Session.Context.RndvScIcAu.Where(Function(x) x.SC = aParentInstance.SC AndAlso x.IC = aParentInstance.IC AndAlso x.ICNODE = aParentInstance.ICNODE).ToList())

            ' Example: no rows gives 1. Saved AUSEQ 1 and 2 plus an unsaved 3 gives 3 + 1 = 4.
            If Not lAttributeList.Any Then
                lResult = Decimal.One
            Else
                lResult = lAttributeList.Select(Function(aX) aX.AUSEQ).Max() + Decimal.One
            End If

            Return lResult

        End Function

#End Region

#Region "ISampleInfoCardAttributes"

        ''' <summary>
        ''' The parent info card is found by ParentId, SecondaryParentId and ParentNode. The DTO
        ''' returned is the one that was passed in.
        ''' </summary>
        Public Function AssignAttribute(aAttributeDTO As AttributeDTO) As AttributeDTO Implements ISampleInfoCardAttributes.AssignAttribute

            Dim lParent As RndvScIc = Session.Context.RndvScIc.FindFast(Session.Context, aAttributeDTO.ParentId, aAttributeDTO.SecondaryParentId, aAttributeDTO.ParentNode)

            If lParent Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("NoSampleAPIFailed"), aAttributeDTO.ShortDescription))
            End If

            AddAttribute(aAttributeDTO, lParent)

            Return aAttributeDTO
        End Function

        ''' <summary>
        ''' The parent lookup only checks that it exists. RemoveAttribute receives the DTO alone.
        ''' </summary>
        Public Sub DeleteAttribute(aAttributeDTO As AttributeDTO) Implements ISampleInfoCardAttributes.DeleteAttribute

            Dim lParent As RndvScIc = Session.Context.RndvScIc.FindFast(Session.Context, aAttributeDTO.ParentId, aAttributeDTO.SecondaryParentId, aAttributeDTO.ParentNode)

            If lParent Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("NoSampleAPIFailed"), aAttributeDTO.ShortDescription))
            End If

            RemoveAttribute(aAttributeDTO)
        End Sub

        ''' <summary>
        ''' The row is identified by the parent key plus the attribute ID and Sequence. Only VALUE
        ''' changes, and nothing is saved here.
        ''' </summary>
        Public Sub UpdateAttribute(aAttributeDTO As AttributeDTO) Implements ISampleInfoCardAttributes.UpdateAttribute

            Dim lInstance As RndvScIcAu = Session.Context.RndvScIcAu.FindFast(
                Session.Context,
                aAttributeDTO.ParentId,
                aAttributeDTO.SecondaryParentId,
                aAttributeDTO.ParentNode,
                aAttributeDTO.ID,
                aAttributeDTO.Sequence)

            If lInstance Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("NoSampleAPIFailed"), aAttributeDTO.ShortDescription))
            End If

            lInstance.VALUE = aAttributeDTO.Value

        End Sub

#End Region

    End Class
End Namespace
