' Manages the attributes attached to plates: it reads a plate's attribute headers as DTOs, applies
' edits from a new/old pair of plate DTOs, assigns or removes single attributes, and seeds a
' plate's attributes from its plate type. The inherited AttributeInheriter runs the shared
' inheritance and update logic. This class supplies the plate-specific hooks that the base class
' calls back into: which plate-type attributes apply, how a plate-attribute row is built and
' added, the audit text for each change, and the next sequence number. All data access goes
' through the session's context.
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Collection
Imports RnD.Common.Enums
Imports RnD.Common.Helpers
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Plate
Imports RnD.BusinessLayer.EF.Common

Namespace Plate
    ''' <summary>
    ''' The plate type appears both as the configurational object and as the link object in the
    ''' generic arguments.
    ''' </summary>
    Public Class PlateAttributes
        Inherits AttributeInheriter(Of RndvPlAu, RndvPl, RndvPlt, RndvPlt)
        Implements IPlateAttributes


        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Rows are read in AUSEQ order and materialised with ToList before mapping, so the
        ''' returned IQueryable runs over an in-memory list. A null aPlateId makes the comparison
        ''' Nothing, which the If turns into False, so no rows match and the result is empty.
        ''' </summary>
        Public Function GetHeaders(ByVal aPlateId As Decimal?) As IQueryable(Of BusinessLayer.Interfaces.Model.AttributeDTO) Implements IPlateAttributes.GetHeaders
            Dim lAttributes As New List(Of AttributeDTO)

            For Each l_plau_dc In Me.Session.Context.RndvPlAu.Where(Function(plau) If(plau.PL = aPlateId, False)).OrderBy(Function(plau) plau.AUSEQ).ToList

                ' Rows whose RndvAu navigation is Nothing are skipped rather than mapped.
                If Not l_plau_dc.RndvAu Is Nothing Then
                    Dim lPlauDto = RndvPlAu_DtoCompiled(l_plau_dc)

                    ' Without the RnDSuiteGMP license, CommentRequired is forced to FALSE,
                    ' whatever the attribute itself says.
                    lPlauDto.CommentRequired = If(Me.Session.Licenses.RnDSuiteGMP, lPlauDto.CommentRequired, Enums.NullableBool.FALSE)

                    lPlauDto = FormatAttributeValueIfPossible(lPlauDto)

                    ' Each header carries an empty value list.
                    lPlauDto.ValueList = New BusinessLayer.Interfaces.Model.ValueList(Of BusinessLayer.Interfaces.Model.ValueListBaseDTO)()

                    lAttributes.Add(lPlauDto)
                End If
            Next

            Return lAttributes.AsQueryable
        End Function

        Public Sub UpdateAttributes(aNewPlate As PlateFullDTO, aOldPlate As PlateFullDTO) Implements IPlateAttributes.UpdateAttributes
            ' Only proceeds when CheckAndSetNestedProperty reports that the attribute lists need
            ' processing. When both lists are Nothing, there is nothing to compare.
            If CheckAndSetNestedProperty(aNewPlate.Attributes, aOldPlate.Attributes) Then
                If aNewPlate.Attributes Is Nothing AndAlso aOldPlate.Attributes Is Nothing Then
                    Exit Sub
                End If

                Dim lRndvPl = Me.Session.Context.RndvPl.FindFast(Me.Session.Context, aNewPlate.ID)

                Dim lNewAttributes = aNewPlate.Attributes.ToList
                Dim lOldAttributes = aOldPlate.Attributes.ToList
                Update(lNewAttributes, lOldAttributes, lRndvPl)
            End If
        End Sub

        Public Sub AssignAttribute(aAttributeDTO As AttributeDTO) Implements IPlateAttributes.AssignAttribute
            ' ParentId identifies the plate. A missing plate raises a BusinessException with the
            ' translated "NoPlate" message.
            Dim lRndvPl = Me.Session.Context.RndvPl.FindFast(Me.Session.Context, aAttributeDTO.ParentId)

            If lRndvPl Is Nothing Then
                Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("NoPlate"))
            End If

            AddAttribute(aAttributeDTO, lRndvPl)
        End Sub

        Public Sub DeleteAttribute(aAttributeDTO As AttributeDTO) Implements IPlateAttributes.DeleteAttribute
            RemoveAttribute(aAttributeDTO)
        End Sub

        ''' <summary>
        ''' Delegates to PopulateAttributesFor with the plate and its type, passing Nothing for the
        ''' remaining two arguments, and returns the DTOs it yields.
        ''' </summary>
        Friend Function AddAttributes(aPlate As RndvPl, aPlateType As RndvPlt) As IEnumerable(Of AttributeDTO)
            Return PopulateAttributesFor(aPlate, aPlateType, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Plates have no link level, so this hook and the mandatory link-level hook return empty
        ''' lists. Only plate-type attributes reach the base logic.
        ''' </summary>
        Protected Overrides Function GetLinkLevelAttributes(aConfigurationalLinkObject As RndvPlt) As List(Of AttributeInheriter(Of RndvPlAu, RndvPl, RndvPlt, RndvPlt).AttributeToBeAssigned)
            Return New List(Of AttributeInheriter(Of RndvPlAu, RndvPl, RndvPlt, RndvPlt).AttributeToBeAssigned)
        End Function

        Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As RndvPlt) As List(Of AttributeInheriter(Of RndvPlAu, RndvPl, RndvPlt, RndvPlt).AttributeToBeAssigned)
            ' Every attribute configured on the plate type becomes a candidate tagged as coming
            ' from the configurational object, then its versions are normalised.
            Dim result = aConfigurationalObject.RndvPltAu.Select(Function(x) New AttributeInheriter(Of RndvPlAu, RndvPl, RndvPlt, RndvPlt).AttributeToBeAssigned(x, AttributeInheriter(Of RndvPlAu, RndvPl, RndvPlt, RndvPlt).AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList
            NormalizeAttributeVersions(result)
            Return result
        End Function

        Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As RndvPlt) As List(Of AttributeInheriter(Of RndvPlAu, RndvPl, RndvPlt, RndvPlt).AttributeToBeAssigned)
            Return New List(Of AttributeInheriter(Of RndvPlAu, RndvPl, RndvPlt, RndvPlt).AttributeToBeAssigned)
        End Function

        Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As RndvPlt) As List(Of AttributeInheriter(Of RndvPlAu, RndvPl, RndvPlt, RndvPlt).AttributeToBeAssigned)
            ' Mandatory subset: only plate-type attributes whose attribute has INHERIT_AU = Yes. A
            ' missing attribute gives Nothing through ?., which the If maps to False, so it is
            ' excluded.
            Dim result = aConfigurationalObject.RndvPltAu.Where(Function(x) If(New Navigable.NavigableRndvPltAu(Me.Session, x, False).RndvAu?.INHERIT_AU = Enums.ThreeState.Yes, False)).Select(Function(x) New AttributeInheriter(Of RndvPlAu, RndvPl, RndvPlt, RndvPlt).AttributeToBeAssigned(x, AttributeInheriter(Of RndvPlAu, RndvPl, RndvPlt, RndvPlt).AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList
            NormalizeAttributeVersions(result)
            Return result


        End Function

        Protected Overrides Function AddAttributeToDbSet(aAttributeToBeAssigned As AttributeInheriter(Of RndvPlAu, RndvPl, RndvPlt, RndvPlt).AttributeToBeAssigned, aOperationalObject As RndvPl) As BusinessLayer.Interfaces.Model.AttributeDTO
            ' The new row is tied to the plate's PL, and WHAT is set to the "assigned" audit
            ' description.
            Dim l_rndvPlAu_dc = New RndvPlAu With {.PL = aOperationalObject.PL, .WHAT = Enums.What.PLAU_Assigned.GetDescription}
            ' The attribute row is looked up by both id and version of the candidate.
            l_rndvPlAu_dc.RndvAu = Me.Session.Context.RndvAu.FindFast(Me.Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
            aAttributeToBeAssigned.MapTo(l_rndvPlAu_dc)

            Me.Session.Context.RndvPlAu.AddFast(Me.Session.Context, l_rndvPlAu_dc)
            ' OverridableParentView is set after the row is added to the context.
            l_rndvPlAu_dc.OverridableParentView = aAttributeToBeAssigned.ConfigurationalParent

            Dim l_rndvPlAu_dto As New BusinessLayer.Interfaces.Model.AttributeDTO
            Map(l_rndvPlAu_dc, l_rndvPlAu_dto)
            Return l_rndvPlAu_dto
        End Function


        ''' <summary>
        ''' Each audit hook returns only the What text for its state; the entity argument is not
        ''' used.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails With {.What = Enums.What.PLAU_Changed.GetDescription}
        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails With {.What = Enums.What.PLAU_Assigned.GetDescription}
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails With {.What = Enums.What.PLAU_Released.GetDescription}
        End Function

        ''' <summary>
        ''' Combines tracked local rows with database rows for the plate, so rows added but not yet
        ''' saved also count. Duplicates of saved rows do not change the Max. For example, AUSEQ 1,
        ''' 2 and 5 give 6; no rows give 1.
        ''' </summary>
        Protected Overrides Function GetSequenceNumber(aRndvPl As RndvPl) As Decimal
            Dim localPlau = Me.Session.Context.RndvPlAu.Local.Where(Function(aX) aX.PL = aRndvPl.PL).ToList
            localPlau.AddRange(Me.Session.Context.RndvPlAu.Where(Function(aX) aX.PL = aRndvPl.PL).ToList)

            If Not localPlau.Any Then
                Return 1
            End If

            Return localPlau.Select(Function(aX) aX.AUSEQ).Max + 1
        End Function

    End Class
End Namespace
