Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace SampleType
    ''' <summary>
    ''' Attributes of a parameter profile assigned to a sample type version (RndvStPpAu), kept as the
    ''' sample type's info profile attributes are.
    ''' </summary>
    Public Class SampleTypeParameterProfileAttributes
        Inherits AttributeBase(Of RndvStPpAu, RndvStPp)
        Implements ISampleTypeParameterProfileAttributes

        Friend Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region " Methods "

        Friend Function GetHeaders(aSampleTypeParameterProfile As SampleTypeParameterProfileFullDTO) As IQueryable(Of AttributeDTO) Implements ISampleTypeParameterProfileAttributes.GetHeaders
            Dim lProfile = aSampleTypeParameterProfile
            ' Selects the attribute rows of a single profile assignment. A row matches only when
            ' every key column agrees with the profile, including PP_VERSION and SEQ. Rows are
            ' ordered by AUSEQ and mapped to DTOs. ToList materialises them before any
            ' descriptions are added.
            Dim lResult = (
                From lUvstppau In Session.Context.RndvStPpAu
                Where lUvstppau.ST = lProfile.ST _
                    AndAlso lUvstppau.VERSION = lProfile.Version _
                    AndAlso lUvstppau.PP = lProfile.PP _
                    AndAlso lUvstppau.PP_VERSION = lProfile.PP_Version _
                    AndAlso lUvstppau.CONTEXT = lProfile.Context _
                    AndAlso lUvstppau.CONTEXT_KEY1 = lProfile.CONTEXT_KEY1 _
                    AndAlso lUvstppau.CONTEXT_KEY2 = lProfile.CONTEXT_KEY2 _
                    AndAlso lUvstppau.CONTEXT_KEY3 = lProfile.CONTEXT_KEY3 _
                    AndAlso lUvstppau.CONTEXT_KEY4 = lProfile.CONTEXT_KEY4 _
                    AndAlso lUvstppau.CONTEXT_KEY5 = lProfile.CONTEXT_KEY5 _
                    AndAlso lUvstppau.SEQ = lProfile.Sequence
                Order By lUvstppau.AUSEQ
                Select lUvstppau
            ).Select(Common.CustomMapper.RndvStPpAu_DtoCompiled).ToList()
            ' Descriptions and value lists are filled in memory on the materialised list.
            Attributes.TryPopulateDescriptions(lResult)
            Me.FillValueList(lResult)
            ' The IQueryable wraps the in-memory list, so any further filtering or paging by the
            ' caller runs in memory and does not query the database again.
            Return lResult.AsQueryable()
        End Function

        ''' <summary>
        ''' The added, updated and removed overrides differ only in the What value they pass to
        ''' GetState, which becomes the audit record's What text.
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(aEntityObject As [Object]) As AttributeAuditDetails
            Return GetState(aEntityObject, What.SampleTypeParameterProfileAttributeUpdated)
        End Function

        Protected Friend Overrides Function GetAddedState(aEntityObject As [Object]) As AttributeAuditDetails
            Return GetState(aEntityObject, What.SampleTypeParameterProfileAttributeAdded)
        End Function

        Protected Friend Overrides Function GetDeletedState(aEntityObject As [Object]) As AttributeAuditDetails
            Return GetState(aEntityObject, What.SampleTypeParameterProfileAttributeRemoved)
        End Function

        ''' <summary>
        ''' Gives the next AUSEQ under the parent: one more than the highest number found, or 1 when
        ''' there is none. Example: AUSEQ values 1, 2 and 4 give 5, so gaps left by removed
        ''' attributes are not reused.
        ''' </summary>
        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvStPp) As Decimal
            ' Tracked rows not yet saved count as well as stored ones; only the maximum is used.
            Dim lRndvStPpAus = Session.Context.RndvStPpAu.Local.Where(Function(aX) IsOfParent(aX, aParentInstance)).ToList()
            ' Stored rows are matched on the same columns IsOfParent checks. They are written
            ' inline so that LINQ to Entities can translate the filter to SQL. A row that is both
            ' tracked and stored appears twice in the list, which does not change the maximum.
            lRndvStPpAus.AddRange(Session.Context.RndvStPpAu.Where(Function(aX) aX.ST = aParentInstance.ST AndAlso aX.VERSION = aParentInstance.VERSION AndAlso aX.PP = aParentInstance.PP AndAlso aX.CONTEXT = aParentInstance.CONTEXT AndAlso aX.CONTEXT_KEY1 = aParentInstance.CONTEXT_KEY1 AndAlso aX.CONTEXT_KEY2 = aParentInstance.CONTEXT_KEY2 AndAlso aX.CONTEXT_KEY3 = aParentInstance.CONTEXT_KEY3 AndAlso aX.CONTEXT_KEY4 = aParentInstance.CONTEXT_KEY4 AndAlso aX.CONTEXT_KEY5 = aParentInstance.CONTEXT_KEY5 AndAlso aX.SEQ = aParentInstance.SEQ).ToList())
            If Not lRndvStPpAus.Any Then
                Return 1D
            End If
            Return lRndvStPpAus.Select(Function(aX) aX.AUSEQ).Max() + 1D
        End Function

        ''' <summary>
        ''' Compares every key column of the parent except PP_VERSION, the same columns the
        ''' stored-row query uses.
        ''' </summary>
        Private Shared Function IsOfParent(aAttribute As RndvStPpAu, aParent As RndvStPp) As Boolean
            Return aAttribute.ST = aParent.ST AndAlso aAttribute.VERSION = aParent.VERSION AndAlso aAttribute.PP = aParent.PP AndAlso aAttribute.CONTEXT = aParent.CONTEXT AndAlso
                   aAttribute.CONTEXT_KEY1 = aParent.CONTEXT_KEY1 AndAlso aAttribute.CONTEXT_KEY2 = aParent.CONTEXT_KEY2 AndAlso aAttribute.CONTEXT_KEY3 = aParent.CONTEXT_KEY3 AndAlso
                   aAttribute.CONTEXT_KEY4 = aParent.CONTEXT_KEY4 AndAlso aAttribute.CONTEXT_KEY5 = aParent.CONTEXT_KEY5 AndAlso aAttribute.SEQ = aParent.SEQ
        End Function

        ''' <summary>
        ''' The audit text names the parameter profile by its short description (PP_SHORT_DESC).
        ''' </summary>
        Private Function GetState(aEntityObject As [Object], aWhat As What) As AttributeAuditDetails
            Dim lResult = New AttributeAuditDetails()
            ' For any object that is not an RndvStPpAu, Values is left unset while What is still
            ' filled in.
            Dim lRndvStPpAu = TryCast(aEntityObject, RndvStPpAu)
            If Not IsNothing(lRndvStPpAu) Then
                ' The profile is looked up by PP and PP_VERSION; when no row matches,
                ' FirstOrDefault stores Nothing as the description.
                lResult.Values = New Dictionary(Of String, Object) From {
                    {"PP_SHORT_DESC", Session.Context.RndvPp.Where(Function(x) x.PP = lRndvStPpAu.PP AndAlso x.VERSION = lRndvStPpAu.PP_VERSION).Select(Function(x) x.SHORT_DESC).FirstOrDefault()}}
            End If
            lResult.What = aWhat.GetDescription()
            Return lResult
        End Function

#End Region

    End Class
End Namespace
