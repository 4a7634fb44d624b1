' Manages the attributes assigned to worksheets. It reads a worksheet's attribute headers, applies
' edits from a new and old worksheet DTO pair, assigns or removes single attributes, and seeds a
' new worksheet's attributes from its worksheet type. Public calls hand off to the
' AttributeInheriter base methods (Update, AddAttribute, RemoveAttribute, PopulateAttributesFor).
' The overrides below give that base the attribute lists of a worksheet type, build the RndvWsAu
' row, pick sequence numbers and supply audit descriptions. All state is kept in the session's
' context.
Imports System.Linq.Expressions
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Worksheet
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Navigable

Namespace Worksheet

    ''' <summary>
    ''' The worksheet type fills both the configurational object slot and the link slot, but only
    ''' object-level lists are ever non-empty.
    ''' </summary>
    Public Class WorksheetAttributes : Inherits AttributeInheriter(Of RndvWsAu, RndvWs, RndvWt, RndvWt)
        Implements IWorksheetAttributes

#Region "Ctor"
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub
#End Region

        ''' <summary>
        ''' Loads the worksheet's assignments ordered by AUSEQ and maps each one. The result is an
        ''' in-memory list wrapped with AsQueryable, so further operators run in memory, not against
        ''' the database.
        ''' </summary>
        Public Function GetHeaders(aWorksheetId As Decimal?) As IQueryable(Of AttributeDTO) Implements IWorksheetAttributes.GetHeaders

            Dim returnList As New List(Of AttributeDTO)
            Dim attributes As List(Of RndvWsAu) = (From wsau In Session.Context.RndvWsAu
                                                   Where wsau.WS = aWorksheetId
                                                   Order By wsau.AUSEQ).ToList

            For Each attribute As RndvWsAu In attributes
                ' Assignments whose RndvAu navigation is Nothing are skipped and produce no
                ' header.
                If attribute.RndvAu IsNot Nothing Then
                    Dim dto = CustomMapper.RndvWsAu_DtoCompiled.Invoke(attribute)
                    ' Without a GMP licence, a comment is never required.
                    dto.CommentRequired = If(Session.Licenses.RnDSuiteGMP, dto.CommentRequired, NullableBool.Undefined)

                    dto = FormatAttributeValueIfPossible(dto)

                    ' Each DTO starts with an empty value list. FillValueList then runs once over
                    ' the whole collection after the loop, not once per attribute.
                    dto.ValueList = New ValueList(Of ValueListBaseDTO)
                    returnList.Add(dto)
                End If
            Next

            FillValueList(returnList)

            Return returnList.AsQueryable
        End Function

        Public Sub UpdateAttributes(aNewWorksheet As WorksheetFullDTO, aOldWorksheet As WorksheetFullDTO) Implements IWorksheetAttributes.UpdateAttributes

            If CheckAndSetNestedProperty(aNewWorksheet.Attributes, aOldWorksheet.Attributes) Then
                'Only continue when at least one of the lists is set
                If Not (aNewWorksheet.Attributes Is Nothing = True AndAlso aOldWorksheet.Attributes Is Nothing = True) Then
                    ' The worksheet is looked up by the new DTO's ID. Both lists are materialised
                    ' before the base Update compares them against this entity.
                    Dim Ws As RndvWs = Session.Context.RndvWs.FindFast(Session.Context, aNewWorksheet.ID)
                    Dim newAttributes As List(Of AttributeDTO) = aNewWorksheet.Attributes.ToList()
                    Dim oldAttributes As List(Of AttributeDTO) = aOldWorksheet.Attributes.ToList()
                    Update(newAttributes, oldAttributes, Ws)
                End If
            End If

        End Sub

        Public Sub AssignAttribute(aAttributeDTO As AttributeDTO) Implements IWorksheetAttributes.AssignAttribute
            ' ParentId carries the worksheet ID of the attribute being assigned.
            Dim Worksheet As RndvWs = Session.Context.RndvWs.FindFast(Session.Context, aAttributeDTO.ParentId)

            If Worksheet Is Nothing Then
                ' An unknown worksheet fails here with the translated "NoWorkSheet" message,
                ' before anything is added.
                Throw New BusinessException(GetTranslatedException("NoWorkSheet"))
            End If

            AddAttribute(aAttributeDTO, Worksheet)

        End Sub

        Public Sub DeleteAttribute(aAttributeDTO As AttributeDTO) Implements IWorksheetAttributes.DeleteAttribute
            RemoveAttribute(aAttributeDTO)
        End Sub

        ''' <summary>
        ''' Seeds a newly created worksheet from its worksheet type, passing Nothing for the last
        ''' two arguments.
        ''' </summary>
        Friend Function AddAttributes(aWorksheet As RndvWs, aWorksheetType As RndvWt) As IEnumerable(Of AttributeDTO)

            Return PopulateAttributesFor(aWorksheet, aWorksheetType, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' Worksheets have no link-level source, so this always returns an empty list.
        ''' </summary>
        Protected Overrides Function GetLinkLevelAttributes(aConfigurationalLinkObject As RndvWt) As List(Of AttributeToBeAssigned)

            Return New List(Of AttributeToBeAssigned)()
        End Function

        Protected Overrides Function GetObjectLevelAttributes(aConfigurationalObject As RndvWt) As List(Of AttributeToBeAssigned)

            ' Every attribute of the worksheet type is offered, tagged as coming from the
            ' configurational object, before versions are normalised.
            Dim result = (From attribute In aConfigurationalObject.RndvWtAu
                          Select New AttributeToBeAssigned(attribute, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList
            NormalizeAttributeVersions(result)

            Return result
        End Function

        Protected Overrides Function GetMandatoryLinkLevelAttributes(aConfigurationalLinkObject As RndvWt) As List(Of AttributeToBeAssigned)

            Return New List(Of AttributeToBeAssigned)()
        End Function

        Protected Overrides Function GetMandatoryObjectLevelAttributes(aConfigurationalObject As RndvWt) As List(Of AttributeToBeAssigned)

            ' The mandatory subset holds only those type attributes whose attribute has INHERIT_AU
            ' set to Yes (see IsAUInherited).
            Dim result = (From attribute In aConfigurationalObject.RndvWtAu
                          Where IsAUInherited(attribute)
                          Select New AttributeToBeAssigned(attribute, AttributeToBeAssigned.AttributeAssignmentLevel.ConfigurationalObject)).ToList
            NormalizeAttributeVersions(result)

            Return result
        End Function

        Protected Overrides Function AddAttributeToDbSet(aAttributeToBeAssigned As AttributeToBeAssigned, aOperationalObject As RndvWs) As AttributeDTO

            Dim wsAttribute = New RndvWsAu() With {
                                                    .WS = aOperationalObject.WS,
                                                    .WHAT = What.Create_Attribute_Assignment_to_Worksheet.GetDescription(),
                                                    .AddLanguageInstanceDelegate = AddressOf LanguageCreator.UpdateLanguageInstance
                                                }

            ' The attribute is resolved by both Id and Version, so the row links to the exact
            ' version being assigned.
            Dim aRndvAU As RndvAu = Session.Context.RndvAu.FindFast(Session.Context, aAttributeToBeAssigned.Id, aAttributeToBeAssigned.Version)
            wsAttribute.RndvAu = aRndvAU

            aAttributeToBeAssigned.MapTo(wsAttribute)
            ' Runs after MapTo and the RndvAu assignment because it reads AU, AU_VERSION and VALUE
            ' from the row and the value-list type from the attribute.
            TrySetValueListTranslations(wsAttribute.AU, wsAttribute.AU_VERSION, wsAttribute.VALUE, aRndvAU.VALUE_LIST_TP, wsAttribute)

            Session.Context.RndvWsAu.AddFast(Session.Context, wsAttribute)
            ' The configurational parent the attribute came from is recorded on the row after it
            ' has been added to the set.
            wsAttribute.OverridableParentView = aAttributeToBeAssigned.ConfigurationalParent

            ' The returned DTO is mapped from the new row, so it reflects what MapTo wrote.
            Dim dto As New AttributeDTO
            CustomMapper.Map(wsAttribute, dto)

            Return dto

        End Function

        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
            ' Each audit hook ignores its entity argument and returns only the fixed description
            ' for its operation.
            Return New AttributeAuditDetails() With {.What = What.Edit_Attribute_Assignment_to_Worksheet.GetDescription()}
        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = What.Create_Attribute_Assignment_to_Worksheet.GetDescription()}
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
            Return New AttributeAuditDetails() With {.What = What.Delete_Attribute_Assignment_to_Worksheet.GetDescription()}
        End Function

        Protected Overrides Function GetSequenceNumber(aRndvWs As RndvWs) As Decimal

            ' DbSet.Local holds tracked rows, including ones added but not yet saved. Several
            ' assignments made in one unit of work therefore get increasing numbers.
            Dim attributeAssignments = Session.Context.RndvWsAu.Local.Where(Function(aX) aX.WS = aRndvWs.WS).ToList()
            ' The database query adds the saved rows. A row present in both lists is counted
            ' twice, which does not change the maximum.
            attributeAssignments.AddRange((From aX In Session.Context.RndvWsAu
                                           Where aX.WS = aRndvWs.WS).
                                              ToList())

            If Not attributeAssignments.Any() Then Return 1

            ' For example, existing AUSEQ values 1, 2 and 5 give 6, and a worksheet with no
            ' assignments gets 1 from the line above.
            Return attributeAssignments.Max(Function(aX) aX.AUSEQ) + 1.0D
        End Function

#Region "Helper Functions"
        Private Function IsAUInherited(aRndvAu As RndvWtAu) As Boolean

            ' Resolves the attribute through the navigable wrapper. A missing attribute counts as
            ' not inherited, so it is never mandatory.
            Dim attribute = New NavigableRndvWtAu(Session, aRndvAu, False).RndvAu
            If attribute IsNot Nothing Then
                Return attribute.INHERIT_AU = ThreeState.Yes
            Else
                Return False
            End If
        End Function
#End Region

    End Class
End Namespace
