' Supplies query, audit and sequencing logic for attributes attached to a method definition inside
' a parameter definition, with RndvPrMtAu rows treated as children of an RndvPrMt row through
' AttributeBase. GetHeaders filters attribute rows by the full parameter and method key, orders
' them by AUSEQ, maps them to DTOs and then enriches them with descriptions and value lists. The
' three audit-state overrides share GetAuditDetails, which looks up the method's short description
' in RndvMt. GetSequenceNumber merges tracked and stored rows to choose the next AUSEQ, and every
' query runs through the shared Session context.
Imports RnD.Model.EF
Imports Telerik.Web.UI
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Security
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Formulae
Imports RnD.BusinessLayer.EF.Historisation
Namespace ParameterDefinition
    ''' <summary>
    ''' Parameter Definition Method Definition Attributes business entity for Entity Framework [RndvPrMtAu] table
    ''' </summary>
    Public Class ParameterDefinitionMethodDefinitionAttributes
        Inherits AttributeBase(Of RndvPrMtAu, RndvPrMt)
        Implements IParameterDefinitionMethodDefinitionAttributes

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "Methods for Parameter Definition Method Definition Attributes query"

        ''' <summary>
        ''' Get attributes for the corresponding Parameter and Method
        ''' </summary>
        ''' <param name="aParameterDefinitionId">Parameter id</param>
        ''' <param name="aParameterDefinitionVersion">Parameter version</param>
        ''' <param name="aMethodDefinitionId">Method id</param>
        ''' <param name="aMethodDefinitionVersion">Method version</param>
        ''' <param name="aMethodSequence">Method sequence</param>
        ''' <returns>List of Header Attributes query</returns>
        Friend Function GetHeaders(aParameterDefinitionId As Decimal, aParameterDefinitionVersion As Decimal,
                                   aMethodDefinitionId As Decimal, aMethodDefinitionVersion As Decimal, aMethodSequence As Decimal?) As IEnumerable(Of AttributeDTO) Implements IParameterDefinitionMethodDefinitionAttributes.GetHeaders
            ' This query is deferred; nothing is read from the database until the ordered
            ' projection below is materialised.
            Dim lUvprmtauList = From lUvprmtau As RndvPrMtAu In Session.Context.RndvPrMtAu
                                Where lUvprmtau.PR = aParameterDefinitionId AndAlso
                                lUvprmtau.VERSION = aParameterDefinitionVersion AndAlso
                                lUvprmtau.MT = aMethodDefinitionId AndAlso
                                lUvprmtau.MT_VERSION = aMethodDefinitionVersion AndAlso
                                lUvprmtau.SEQ = aMethodSequence
            ' Ordering by AUSEQ before mapping keeps the attributes in their stored sequence, and
            ' ToList materialises the DTOs so the next two steps can change them in memory.
            Dim list = (From lUvprmtau As RndvPrMtAu In lUvprmtauList
                        Order By lUvprmtau.AUSEQ).Select(CustomMapper.RndvPrMtAu_DtoCompiled).ToList
            Attributes.TryPopulateDescriptions(list)
            FillValueList(list)


            ' AsQueryable wraps the in-memory list, so any further query a caller builds runs over
            ' these DTOs, not against the database.
            Return list.AsQueryable

        End Function

#End Region

        ''' <summary>
        ''' Get audit details of an updated Parameter Definition Method Definition Attribute
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(aEntityObject As Object) As AttributeAuditDetails
            ' If the object is not an RndvPrMtAu, Values is left unset but What is still filled
            ' with the update description.
            Dim lDetails As New AttributeAuditDetails

            Dim lNewAttrValue = TryCast(aEntityObject, RndvPrMtAu)

            If Not IsNothing(lNewAttrValue) Then
                lDetails.Values = GetAuditDetails(lNewAttrValue)

            End If
            lDetails.What = What.RPMA_UPD.GetDescription
            Return lDetails
        End Function

        ''' <summary>
        ''' Same shape as GetUpdatedState; only the What code differs, RPMA_INS for an insert.
        ''' </summary>
        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As AttributeAuditDetails
            Dim lDetails As New AttributeAuditDetails

            Dim lNewAttrValue = TryCast(aEntityObject, RndvPrMtAu)
            If Not IsNothing(lNewAttrValue) Then
                lDetails.Values = GetAuditDetails(lNewAttrValue)
            End If
            lDetails.What = What.RPMA_INS.GetDescription

            Return lDetails
        End Function

        ''' <summary>
        ''' Same shape as GetUpdatedState; only the What code differs, RPMA_DEL for a delete.
        ''' </summary>
        Protected Friend Overrides Function GetDeletedState(aEntityObject As Object) As AttributeAuditDetails
            Dim lDetails As New AttributeAuditDetails

            Dim lNewAttrValue = TryCast(aEntityObject, RndvPrMtAu)
            If Not IsNothing(lNewAttrValue) Then
                lDetails.Values = GetAuditDetails(lNewAttrValue)
            End If
            lDetails.What = What.RPMA_DEL.GetDescription

            Return lDetails
        End Function

        ''' <summary>
        ''' The next AUSEQ is one more than the highest AUSEQ among rows matching the parent on PR,
        ''' VERSION, MT and SEQ. Rows come from Local, which holds entities tracked by the context
        ''' including unsaved additions, plus rows read from the database. A row present in both
        ''' appears twice, which does not change the maximum. Example: stored AUSEQ 1 and 2 plus an
        ''' unsaved 3 gives 4.
        ''' </summary>
        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvPrMt) As Decimal
            Dim lUvprmtauList = Session.Context.RndvPrMtAu.Local.Where(Function(aX) aX.PR = aParentInstance.PR AndAlso
                                                                aX.VERSION = aParentInstance.VERSION AndAlso
                                                                aX.MT = aParentInstance.MT AndAlso
                                                                aX.SEQ = aParentInstance.SEQ).ToList()
            lUvprmtauList.AddRange((From aX In Session.Context.RndvPrMtAu
                                   Where aX.PR = aParentInstance.PR AndAlso
                                   aX.VERSION = aParentInstance.VERSION AndAlso
                                   aX.MT = aParentInstance.MT AndAlso
                                   aX.SEQ = aParentInstance.SEQ).ToList)
            ' With no matching rows at all, numbering starts at 1.
            If lUvprmtauList.Any = False Then

                Return 1
            Else
                Return lUvprmtauList.Select(Function(aX) aX.AUSEQ).Max + 1
            End If

        End Function

        ''' <summary>
        ''' Builds the audit value map; its only entry is the method's short description.
        ''' </summary>
        Private Function GetAuditDetails(aRndvPrMtAu As RndvPrMtAu) As Dictionary(Of String, Object)

            Dim lChildValues = New Dictionary(Of String, Object)()
            Dim lUvMtDto As MethodDefinitionHeaderDTO
            ' When MT_VERSION is -1, the lookup takes the method row flagged active instead of
            ' matching a specific version.
            If aRndvPrMtAu.MT_VERSION = -1 Then
                lUvMtDto = (From lUvMt In Session.Context.RndvMt
                            Where lUvMt.MT = aRndvPrMtAu.MT AndAlso lUvMt.ACTIVE = NullableBool.True).Select(CustomMapper.RndvMt_Dto).FirstOrDefault

            Else
                lUvMtDto = (From lUvMt In Session.Context.RndvMt
                            Where lUvMt.MT = aRndvPrMtAu.MT AndAlso lUvMt.VERSION = aRndvPrMtAu.MT_VERSION).Select(CustomMapper.RndvMt_Dto).FirstOrDefault

            End If

            ' Fallback when no row matched: the highest ObjectVersion among all versions of the
            ' method is chosen. Example: versions 1, 2 and 3 with none matching gives version 3.
            If lUvMtDto Is Nothing Then
                Dim list = (From lUvMt In Session.Context.RndvMt
                            Where lUvMt.MT = aRndvPrMtAu.MT).Select(CustomMapper.RndvMt_Dto)
                lUvMtDto = list.Where(Function(x) x.ObjectVersion.Value = list.Max(Function(y) y.ObjectVersion.Value)).FirstOrDefault

            End If


            ' Stored under the key MT_SHORT_DESC for the audit record.
            lChildValues.Add("MT_SHORT_DESC", lUvMtDto.ShortDescription)

            Return lChildValues
        End Function

    End Class
End Namespace
