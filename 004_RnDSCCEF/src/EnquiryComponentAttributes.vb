' Copies, reads and numbers the attribute rows of enquiry components, and gives the audit text for
' their changes. CreateEnquiryComponentAttributes maps each attribute of a specification component
' through a lazily created assembler and re-keys it to the enquiry side using an ID correlation
' dictionary. GetHeaders loads a component's attribute rows, resolves each row's attribute
' definition, and returns DTOs sorted by sequence. The remaining members override the generic
' attribute base class for this entity pair.
Imports System.Globalization
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.Assemblers
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods

Public Class EnquiryComponentAttributes
    Inherits AttributeBase(Of
        RndvEnIiCompAu, RndvEnIiComp)

    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Friend Sub CreateEnquiryComponentAttributes(
        ByVal aEnquiryComponent As RndvEnIiComp, ByVal aSpecificationComponent As RndvSpIiComp,
        ByVal aSpecEnquiryIDCorelation As Dictionary(Of Decimal?, Decimal?))
        ' The query is deferred and runs only when the loop enumerates it.
        Dim specificationComponentAttributes = (From x In Session.Context.RndvSpIiCompAu
                                                Where x.UNIQUE_ID = aSpecificationComponent.UNIQUE_ID)

        For Each sca In specificationComponentAttributes
            Dim LEnquiryComponentAttribute As RndvEnIiCompAu
            LEnquiryComponentAttribute = EnquiryComponentAssembler.Map(sca)
            ' The dictionary maps specification unique IDs to enquiry unique IDs. A specification
            ' ID that is not a key throws, and a Nothing value converts to 0.
            LEnquiryComponentAttribute.UNIQUE_ID = Convert.ToDecimal(aSpecEnquiryIDCorelation(sca.UNIQUE_ID), CultureInfo.InvariantCulture)
            Session.Context.RndvEnIiCompAu.AddFast(Session.Context, LEnquiryComponentAttribute)
        Next

    End Sub

    Friend Function GetHeaders(ByVal aUniqueId As Decimal?) As IQueryable(Of AttributeDTO)
        Dim LParent As RndvEnIiComp
        LParent = Session.Context.RndvEnIiComp.FindFast(Session.Context, aUniqueId)

        Dim LAttributeDTOs As New List(Of AttributeDTO)
        ' Each attribute row of the parent becomes one DTO. The row supplies the sequence and
        ' value, and its linked attribute definition supplies the rest.
        For Each LFD In LParent.RndvEnIiCompAu
            Dim LNavigableToAttribute As New NavigableRndvEnIiCompAu(Session, LFD, True)
            Dim LAttribute = LNavigableToAttribute.RndvAu

            ' One row whose attribute definition cannot be resolved aborts the whole call rather
            ' than being skipped.
            If LAttribute Is Nothing Then
                Throw New InconsistencyException(
                        GetTranslatedException("AttributeNotFound"))
            End If

            Dim LAttributeDTO As New AttributeDTO
            CustomMapper.Map(LAttribute, LAttributeDTO)
            LAttributeDTO.ParentId = aUniqueId
            LAttributeDTO.Sequence = LFD.AUSEQ
            LAttributeDTO.Value = LFD.VALUE
            LAttributeDTOs.Add(LAttributeDTO)
        Next
        FillValueList(LAttributeDTOs.AsQueryable)
        ' Sorting happens after FillValueList, so stored sequences 3, 1, 2 come back as 1, 2, 3.
        Return LAttributeDTOs.OrderBy(Function(x) x.Sequence).AsQueryable
    End Function

    ''' <summary>
    ''' The added, deleted and updated audit states set only the What description and ignore the
    ''' entity passed in.
    ''' </summary>
    Protected Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
        Dim state As New AttributeAuditDetails With {
            .What = What.EnquiryComponentAttributeAdded.GetDescription()
        }
        Return state
    End Function

    Protected Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
        Dim state As New AttributeAuditDetails With {
            .What = What.EnquiryComponentAttributeDeleted.GetDescription()
        }
        Return state
    End Function

    Protected Overrides Function GetSequenceNumber(aParentInstance As RndvEnIiComp) As Decimal
        ' Local holds tracked rows, including added but unsaved ones. The second query adds saved
        ' rows, so the next number also covers pending inserts. Duplicates do not change the
        ' maximum.
        Dim compAUs As List(Of RndvEnIiCompAu) = (From compAU In Session.Context.RndvEnIiCompAu.Local
                                                  Where compAU.UNIQUE_ID = aParentInstance.UNIQUE_ID).ToList()
        compAUs.AddRange((From compAU In Session.Context.RndvEnIiCompAu
                          Where compAU.UNIQUE_ID = aParentInstance.UNIQUE_ID
                          Select compAU).ToList)

        ' With no rows the sequence starts at 1. With saved 1 and 2 plus a pending 3, it returns
        ' 4.
        If Not compAUs.Any Then
            Return 1
        Else
            Return compAUs.Select(Function(aX) aX.AUSEQ).Max() + 1
        End If
    End Function

    Protected Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
        Dim state As New AttributeAuditDetails With {
            .What = What.EnquiryComponentAttributeUpdated.GetDescription()
        }
        Return state
    End Function

    Private _mEnquiryComponentAssembler As EnquiryComponentAssembler = Nothing
    ''' <summary>
    ''' The assembler is created on first use and reused for the lifetime of this instance.
    ''' </summary>
    Private ReadOnly Property EnquiryComponentAssembler As EnquiryComponentAssembler
        Get
            If _mEnquiryComponentAssembler Is Nothing Then
                _mEnquiryComponentAssembler = New EnquiryComponentAssembler()
            End If
            Return _mEnquiryComponentAssembler
        End Get
    End Property
End Class
