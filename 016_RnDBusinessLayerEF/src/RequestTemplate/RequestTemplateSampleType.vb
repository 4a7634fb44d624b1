' Loads one request-template/sample-type link by its four-part key from an entity view, maps it to
' a full DTO, then fills in attribute headers and the sample type's description. The description
' comes from the sample type's active version, found through VersionValidator. GetFull does all
' the work, and the interface method only forwards to it.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Common.Enums
Imports RnD.Common

Namespace RequestTemplate
	Public Class RequestTemplateSampleType
		Inherits SessionObject
		Implements IRequestTemplateSampleType

		''' <summary>
		''' Friend, so only this assembly creates instances; the session is kept by the base class
		''' for the context queries below.
		''' </summary>
		Friend Sub New(aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
			MyBase.New(aSession)
		End Sub

#Region "Obtain"

		''' <summary>
		''' Get Full object by composite Key
		''' </summary>
		''' <param name="aRequestTemplateId"></param>
		''' <param name="aRequestTemplateVersion"></param>
		''' <param name="aSampleTypeId"></param>
		''' <param name="aSeq"></param>
		''' <returns></returns>
		Friend Function GetFull(aRequestTemplateId As Decimal, aRequestTemplateVersion As Decimal,
		                        aSampleTypeId As Decimal, aSeq As Decimal) As RequestTemplateSampleTypeFullDTO
			' All four key parts must match; FirstOrDefault yields Nothing when no row does.
			Dim lRequestTemplateSampleType = (From lUvrtst In Session.Context.RndvRtSt
			                                  Where lUvrtst.RT = aRequestTemplateId AndAlso lUvrtst.VERSION = aRequestTemplateVersion _
			                                    AndAlso lUvrtst.ST = aSampleTypeId AndAlso lUvrtst.SEQ = aSeq).
				Select(CustomMapper.RndvRtSt_RTSTFullDto).
				FirstOrDefault()

			' A missing link returns Nothing before any further lookup, so callers must check for
			' it.
			If lRequestTemplateSampleType Is Nothing Then Return Nothing

			Dim lRequestTemplateSampleTypeAttributes As New RequestTemplateSampleTypeAttributes(Session)
			' Keys come from the mapped DTO rather than the parameters; ST_Version.Value throws if
			' the row has no sample-type version.
			lRequestTemplateSampleType.Attributes = lRequestTemplateSampleTypeAttributes.GetHeaders(lRequestTemplateSampleType.RT, lRequestTemplateSampleType.Version,
			                                                                                        lRequestTemplateSampleType.ST, lRequestTemplateSampleType.ST_Version.Value,
			                                                                                        lRequestTemplateSampleType.Sequence)

			'get ST Description
			Dim lActiveVersion = VersionValidator.GetActiveVersion(Of SampleTypeRecord)(lRequestTemplateSampleType.ST.Value, lRequestTemplateSampleType.ST_Version.Value)
			' Looks up the sample type at its active version, not necessarily the version stored
			' on the link.
			Dim lST = Session.Context.RndvSt.FindFast(Session.Context, lRequestTemplateSampleType.ST, lActiveVersion)
			lRequestTemplateSampleType.Description = lST.DESCRIPTION

			Return lRequestTemplateSampleType
		End Function
		''' <summary>
		''' Private explicit implementation, so interface callers reach the same GetFull logic.
		''' </summary>
		Private Function IRequestTemplateSampleType_GetFull(aRequestTemplateId As Decimal, aRequestTemplateVersion As Decimal,
		                        aSampleTypeId As Decimal, aSeq As Decimal) As RequestTemplateSampleTypeFullDTO Implements IRequestTemplateSampleType.GetFull
			Return GetFull(aRequestTemplateId, aRequestTemplateVersion, aSampleTypeId, aSeq)
		End Function

#End Region

	End Class
End Namespace
