' Carries the data needed to initialize a sample as a plain property bag with no logic, exposed
' through IInitializer and IBaseStub. Nullable Decimal links such as template, request, worksheet
' or plate hold Nothing when the sample has no such link, while SampleId, Context and SchedulerId
' default to 0.
Imports RnD.BusinessLayer.EF.Stubs.Interfaces
Imports RnD.Common.Interfaces

Namespace Stubs
	Public Class InitializerStub
		Implements IInitializer, IBaseStub

#Region "Properties"
		Public Property SampleId As Decimal Implements IInitializer.SampleId
		Public Property ShortDescription As String Implements IInitializer.ShortDescription
		Public Property Description As String Implements IInitializer.Description
		Public Property ReferenceDate As DateTimeOffset? Implements IInitializer.ReferenceDate
		Public Property Template As Decimal? Implements IInitializer.Template

		Public Property TemplateVersion As Decimal? Implements IInitializer.TemplateVersion
		Public Property Context As Decimal Implements IInitializer.Context
		Public Property RequestId As Decimal? Implements IInitializer.RequestId
		Public Property WorksheetId As Decimal? Implements IInitializer.WorksheetId
		Public Property PlateId As Decimal? Implements IInitializer.PlateId
		Public Property WorkflowId As Decimal? Implements IInitializer.WorkflowId
		Public Property ChartId As Decimal? Implements IInitializer.ChartId
		Public Property SpecificationId As Decimal? Implements IInitializer.SpecificationId
		Public Property SpecificationVersion As Decimal? Implements IInitializer.SpecificationVersion
		Public Property EnquiryId As Decimal? Implements IInitializer.EnquiryId

		''' <summary>
		''' EventTemplateId, EventTemplateVersion and EventId implement no interface member, so code
		''' can reach them only through an InitializerStub reference, not through IInitializer.
		''' </summary>
		Public Property EventTemplateId As Decimal

		Public Property EventTemplateVersion As Decimal

		Public Property EventId As Decimal

		Public Property SchedulerId As Decimal Implements IInitializer.SchedulerId

#End Region


	End Class
End Namespace
