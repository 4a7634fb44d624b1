' Reads, assigns, updates and removes the attributes attached to a price, and reconciles a price's
' old and new attribute lists through members inherited from AttributeBase. Reads combine rows
' already in the database with rows still pending as Added in the Entity Framework change tracker,
' so attributes assigned earlier in the same session appear before any save. Audit hooks build an
' AttributeAuditDetails whose action comes from the What enum and whose values hold the owning
' price's priceable object description. The price mapping and description helpers are created on
' first use and reused for the life of the instance.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Pricebook
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Pricebook
    Public Class PriceAttributes
        Inherits AttributeBase(Of RndvPcAu, RndvPc)
        Implements IPriceAttributes

        ''' <summary>
        ''' The session goes to the base class and is also passed to the Price helper, so both work
        ''' against the same context.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region " Private Properties "

        ''' <summary>
        ''' Created on first access through the property below, so code paths that never audit never
        ''' build an assembler.
        ''' </summary>
        Private WithEvents _mPriceAssembler As PriceAssembler = Nothing
        Private ReadOnly Property PriceAssembler As PriceAssembler
            Get
                If _mPriceAssembler Is Nothing Then
                    _mPriceAssembler = New PriceAssembler
                End If
                Return _mPriceAssembler
            End Get
        End Property

        ''' <summary>
        ''' Built lazily with this object's session, so price descriptions are read from the same
        ''' context as the attributes.
        ''' </summary>
        Private mPrice As Price
        Private ReadOnly Property Price As Price
            Get
                If mPrice Is Nothing Then
                    mPrice = New Price(Me.Session)
                End If

                Return Me.mPrice
            End Get
        End Property
#End Region


        ''' <summary>
        ''' aPriceId must have a value, because the change-tracker query reads aPriceId.Value when
        ''' AddRange enumerates it.
        ''' </summary>
        Public Function GetHeaders(ByVal aPriceId As Decimal?) As IQueryable(Of AttributeDTO) Implements IPriceAttributes.GetHeaders
            Dim lAttributes = New List(Of AttributeDTO)
            ' Saved rows come back sorted by AUSEQ, and pending Added rows are appended after them
            ' in tracker order without re-sorting.
            Dim lPcAus = (From pcau In Session.Context.RndvPcAu Where pcau.PC = aPriceId Order By pcau.AUSEQ).ToList()
            Dim lAddedPcAus = From x In Session.Context.ChangeTracker.Entries(Of RndvPcAu)()
                              Where x.State = System.Data.Entity.EntityState.Added AndAlso x.Entity.PC = aPriceId.Value
                              Select x.Entity
            lPcAus.AddRange(lAddedPcAus)
            For Each lAttributePrice As RndvPcAu In lPcAus
                ' Rows whose RndvAu navigation is Nothing produce no header.
                If lAttributePrice.RndvAu IsNot Nothing Then
                    Dim lNewAttributeDTO = RnD.BusinessLayer.EF.Common.CustomMapper.RndvPcAu_DtoCompiled(lAttributePrice)
                    ' CommentRequired is kept only when the RnDSuiteGMP license is on; otherwise
                    ' it is reported as Undefined.
                    lNewAttributeDTO.CommentRequired = If(Me.Session.Licenses.RnDSuiteGMP = True, lNewAttributeDTO.CommentRequired, NullableBool.Undefined)
                    lNewAttributeDTO = FormatAttributeValueIfPossible(lNewAttributeDTO)
                    ' Each DTO starts with an empty list, and FillValueList fills all of them in
                    ' one pass after the loop.
                    lNewAttributeDTO.ValueList = New ValueList(Of ValueListBaseDTO)
                    lAttributes.Add(lNewAttributeDTO)
                End If
            Next
            FillValueList(lAttributes)
            ' The result is an in-memory list, so any further query operators run in memory, not
            ' against the database.
            Return lAttributes.AsQueryable()
        End Function


        Public Function AssignAttribute(ByVal aAttributeDTO As AttributeDTO) As AttributeDTO Implements IPriceAttributes.AssignAttribute
            ' ParentId carries the price key; a missing price raises a translated
            ' BusinessException formatted with the attribute's short description.
            Dim lPrice = Me.Session.Context.RndvPc.FindFast(Me.Session.Context, aAttributeDTO.ParentId)
            If lPrice Is Nothing Then Throw New BusinessException(String.Format(Me.GetTranslatedException("NoPriceAPIFailed"), aAttributeDTO.ShortDescription))
            AddAttribute(aAttributeDTO, lPrice)
            ' Returns the same DTO instance that was passed in.
            Return aAttributeDTO
        End Function

        Public Sub DeleteAttribute(ByVal aAttributeDTO As AttributeDTO) Implements IPriceAttributes.DeleteAttribute
            RemoveAttribute(aAttributeDTO)
        End Sub

        Public Sub UpdateAttribute(ByVal aAttributeDTO As AttributeDTO) Implements IPriceAttributes.UpdateAttribute
            ' The row is found by price, attribute ID and sequence; only VALUE changes on the
            ' tracked entity, and nothing is saved here.
            Dim lAttribute = Me.Session.Context.RndvPcAu.FindFast(Me.Session.Context, aAttributeDTO.ParentId, aAttributeDTO.ID, aAttributeDTO.Sequence)
            If lAttribute Is Nothing Then Throw New BusinessException(String.Format(Me.GetTranslatedException("AttributeNotFound"), aAttributeDTO.ShortDescription))
            lAttribute.VALUE = aAttributeDTO.Value
        End Sub


        Friend Sub UpdateAttributes(ByVal aNewPrice As PriceFullDTO, ByVal aOldPrice As PriceFullDTO)
            ' Reconciliation runs only when CheckAndSetNestedProperty returns True for the two
            ' attribute lists.
            If CheckAndSetNestedProperty(aNewPrice.Attributes, aOldPrice.Attributes) Then
                If (aNewPrice.Attributes IsNot Nothing) OrElse (aOldPrice.Attributes IsNot Nothing) Then
                    Dim lRndvPc As RndvPc = Me.Session.Context.RndvPc.FindFast(Me.Session.Context, aNewPrice.ID)
                    Dim lNewAttributes = aNewPrice.Attributes.ToList
                    Dim lOldAttributes = aOldPrice.Attributes.ToList
                    Me.Update(lNewAttributes, lOldAttributes, lRndvPc)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The interface call forwards to the Friend method, so callers inside and outside the
        ''' assembly share one path.
        ''' </summary>
        Private Sub IPriceAttributes_UpdateAttributes(ByVal aNewPrice As PriceFullDTO, ByVal aOldPrice As PriceFullDTO) Implements IPriceAttributes.UpdateAttributes
            Me.UpdateAttributes(aNewPrice, aOldPrice)
        End Sub

        ''' <summary>
        ''' What is set even when the object is not an RndvPcAu; in that case Values stays unset.
        ''' The added and deleted hooks below differ only in the What value.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(ByVal aEntityObject As Object) As AttributeAuditDetails
            Dim aResult As New AttributeAuditDetails
            Dim lPriceAU = TryCast(aEntityObject, RndvPcAu)
            If Not IsNothing(lPriceAU) Then
                aResult.Values = GetAuditDetails(lPriceAU)
            End If
            aResult.What = What.Edited.GetDescription
            Return aResult
        End Function

        Protected Friend Overrides Function GetAddedState(ByVal aEntityObject As Object) As AttributeAuditDetails
            Dim aResult As New AttributeAuditDetails
            Dim lPriceAU = TryCast(aEntityObject, RndvPcAu)
            If Not IsNothing(lPriceAU) Then
                aResult.Values = GetAuditDetails(lPriceAU)
            End If
            aResult.What = What.Added.GetDescription
            Return aResult
        End Function

        Protected Friend Overrides Function GetDeletedState(ByVal aEntityObject As Object) As AttributeAuditDetails
            Dim aResult As New AttributeAuditDetails
            Dim lPriceAU = TryCast(aEntityObject, RndvPcAu)
            If Not IsNothing(lPriceAU) Then
                aResult.Values = GetAuditDetails(lPriceAU)
            End If
            aResult.What = What.Deleted.GetDescription
            Return aResult
        End Function

        Protected Overrides Function GetSequenceNumber(aRndvPc As RndvPc) As Decimal
            ' Local holds tracked rows, including pending adds, and the database query adds saved
            ' rows; duplicates do not change the maximum. Example: saved sequences 1, 2, 3 plus a
            ' pending 4 give 5, and no rows at all give 1.
            Dim lPcAus = (From pcau In Session.Context.RndvPcAu.Local Where pcau.PC = aRndvPc.PC).ToList
            lPcAus.AddRange((From pcau In Session.Context.RndvPcAu Where pcau.PC = aRndvPc.PC).ToList)
            If Not lPcAus.Any() Then
                Return 1
            Else
                Return lPcAus.Select(Function(aX) aX.AUSEQ).Max + 1
            End If
        End Function

        Private Function GetAuditDetails(aRndvPcAu As RndvPcAu) As Dictionary(Of String, Object)
            Dim lResult = New Dictionary(Of String, Object)
            ' The loaded navigation is used when present; otherwise the price is looked up by the
            ' row's PC key.
            Dim lPrice As RndvPc = aRndvPcAu.RndvPc
            If aRndvPcAu.RndvPc Is Nothing Then lPrice = Me.Session.Context.RndvPc.FindFast(Session.Context, aRndvPcAu.PC)
            If lPrice IsNot Nothing Then
                Dim lPriceDto = PriceAssembler.Map(lPrice)
                Price.PopulatePriceableDescription(lPriceDto)
                ' The description is stored under the fixed key PRICE_OBJ_SHORT_DESC.
                lResult.Add("PRICE_OBJ_SHORT_DESC", lPriceDto.PriceableObjectDescription)
                Return lResult
            End If
        End Function
    End Class

End Namespace
