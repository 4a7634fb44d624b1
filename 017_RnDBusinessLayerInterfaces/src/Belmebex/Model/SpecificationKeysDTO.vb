Imports System.Collections.Generic
Imports System.ComponentModel.DataAnnotations

Namespace Belmebex.Model
	''' <summary>
	''' Both keys are nullable, so an unset key is Nothing rather than 0. The described-key and
	''' regulatory header types inherit this.
	''' </summary>
	Public Class SpecificationKeysDTO

        ''' <summary>
        ''' Information type <Decimal>. Cannot be empty. Maximum length by technical key is 18. Here is displayed not the technical et, but the number. Cannot be empty.
        ''' </summary>
        Public Property ID() As Decimal?

		''' <summary>
		''' Information type <Decimal>. Cannot be empty. Displayed in the interface as "Internal number". Only z9 numbers are permitted. Maximum length is 9.
		''' </summary>
		Public Property Version() As Decimal?
	End Class
	Public Class SpecificationDescribedKeysDTO
		Inherits SpecificationKeysDTO

		''' <summary>
		''' Information type <string>. The maximum length of this information/attribute is 20.
		''' </summary>
		Public Property SpecificationValue() As String
		''' <summary>
		''' Information type <string>. The maximum length of this information/attribute is 255.
		''' </summary>
		Public Property Description() As String
		Public Property SpecificationStatus() As String
		Public Property SpecificationStatusColor() As String
		Public Property MaterialBaseUnit() As String
	End Class

	''' <summary>
	''' Context keys are carried both as the five CONTEXT_KEY properties and as the ContextKeys
	''' list, as IHasContextKeys requires. Nothing here keeps the two in step. Context reads 0 when
	''' unset, while SpecificationType and LifeCycle stay Nothing.
	''' </summary>
	Public Class CreateSpecificationDTO
		Implements RnD.Common.Interfaces.IHasContextKeys

		Public Property FrameNumber() As String
		Public Property MaterialValue() As String
		Public Property MaterialDescription() As String
		Public Property SpecificationType() As Decimal?
		Public Property LifeCycle() As Decimal?
		Public Property Context() As Decimal
		Public Property CONTEXT_KEY1() As String Implements RnD.Common.Interfaces.IHasContextKeys.CONTEXT_KEY1
		Public Property CONTEXT_KEY2() As String Implements RnD.Common.Interfaces.IHasContextKeys.CONTEXT_KEY2
		Public Property CONTEXT_KEY3() As String Implements RnD.Common.Interfaces.IHasContextKeys.CONTEXT_KEY3
		Public Property CONTEXT_KEY4() As String Implements RnD.Common.Interfaces.IHasContextKeys.CONTEXT_KEY4
		Public Property CONTEXT_KEY5() As String Implements RnD.Common.Interfaces.IHasContextKeys.CONTEXT_KEY5
		Public Property ContextKeys() As List(Of RnD.BusinessLayer.Interfaces.Model.ContextKeyDTO)
		Public Property IsCopyOrNewVersion() As Boolean
		Public Property Translations() As List(Of RnD.BusinessLayer.Interfaces.Model.TranslationDTO)
	End Class

	''' <summary>
	''' Uses ContextKey1 to ContextKey5 and does not implement IHasContextKeys, so it cannot be
	''' passed where that interface is expected.
	''' </summary>
	Public Class SourceSpecificationDTO

		Public Property MaterialValue() As String
		Public Property SpecificationDescription() As String
		Public Property FrameShortDescription() As String
		Public Property SpecificationType() As Decimal
		Public Property SpecificationLifeCycleId() As Decimal
		Public Property AvailableVersions() As List(Of Decimal)
        Public Property Context() As Decimal
        Public Property ContextKey1() As String
        Public Property ContextKey2() As String
        Public Property ContextKey3() As String
        Public Property ContextKey4() As String
        Public Property ContextKey5() As String
        Public Property FrameContexts As IEnumerable(Of RnD.BusinessLayer.Interfaces.Model.ContextDTO)
    End Class

	''' <summary>
	''' Unlike SpecificationKeysDTO, ID and Version here are non-nullable and read 0 when not set.
	''' </summary>
	Public Class AssignedSpecificationDTO
		Inherits RnD.Common.Interfaces.BaseDTO

		''' <summary>
		''' Information type <decimal>. The maximum length of this information will be 18.
		''' </summary>
		Public Property Status As Decimal?
		Public Property StatusDescription As String
		<RnD.Common.Attributes.PreventCustomExport>
		Public Property AccessRight As Global.RnD.Common.Enums.AccessRight
		''' <summary>
		''' TypeName always reports "SpecificationFullDTO", even on derived types. The setter drops
		''' whatever is assigned, so setting or deserializing it changes nothing.
		''' </summary>
		Public Property TypeName As String
			Get
				Return "SpecificationFullDTO"
			End Get
			Set(value As String)

			End Set
		End Property

		''' <summary>
		''' Information type <decimal>. The maximum length of this information will be 18.
		''' </summary>
		Public Property ParentId() As decimal

		Public Property ID() As Decimal
		Public Property Version() As Decimal

		''' <summary>
		''' Information type <string>. The maximum length of this information will be 50.
		''' </summary>
		Public Property SpecificationValue() As String
		''' <summary>
		''' Information type <string>. The maximum length of this information will be 200.
		''' </summary>
		Public Property Description() As String
		''' <summary>
		''' Status line, formatting information
		''' </summary>
		<MaxLength(255)>
		Public Property StatusStyle1 As String
		''' <summary>
		''' Information type <decimal>. The maximum length of this information will be 18.
		''' </summary>
		Public Property LifeCycleID() As decimal

		''' <summary>
		''' Information type <string>. The max lenh of this information is 50.
		''' </summary>
		Public Property LifeCycleDescription As String
		Public Property AllowModify As Global.RnD.Common.Enums.AllowModify

	End Class

	Public Class AssignedPhantomSpecificationDTO
		Inherits AssignedSpecificationDTO

		Public Property IsPhantom As Boolean
		Public Property Active As Global.RnD.Common.Enums.NullableBool
		Public Property Historic As Global.RnD.Common.Enums.NullableBool
		Public Property Approved As Global.RnD.Common.Enums.NullableBool

	End Class

	Public Class AssignObjectToSpecificationResponseDTO
		Inherits Global.RnD.Common.Interfaces.AssignObjectsResultDTO

		''' <summary>
		''' This is a public field, not a property. Each instance creates it as an empty list, so it
		''' is never Nothing unless reassigned.
		''' </summary>
		Public AssignedItems As New List(Of String)
	End Class

	''' <summary>
	''' Used on grid on the specification overview. Same content as SpecificationFullDTO.
	''' </summary>
	Public Class SpecificationGridRowDTO
		Inherits SpecificationFullDTO

        ''' <summary>
        '''     Information type <Boolean>. Indicates if a row should be saved.
        ''' </summary>
        Public Property ShouldSaveChanges As Boolean = True
    End Class

	''' <summary>
	''' Each limit is held both as DateTimeOffset and as Date. The class does not keep the pairs
	''' consistent.
	''' </summary>
	Public Class PEDLimits
		Public Property MinPEDOffset As DateTimeOffset?
		Public Property MaxPEDOffset As DateTimeOffset?
		Public Property MinPED As Date?
		Public Property MaxPED As Date?
	End Class

	Public Class DeleteSpecificationResult
		Public Property ID As Decimal
		Public Property Version As Decimal
		Public Property ShortDescription As String
		''' <summary>
		''' Starts as True, so a result counts as succeeded unless code sets it to False.
		''' </summary>
		Public Property Succeeded As Boolean = True
		Public Property ReferencedInType As String
		Public Property ReferencedInShortDescription As String
	End Class

	Public Class RegulatorySpecificationHeaderDTO
		Inherits SpecificationKeysDTO

        ''' <summary>
        '''     Information type <string>. Cannot be empty.
        '''     The maximum length of this information will be 20.
        ''' </summary>
        Public Property SpecificationValue As String

        ''' <summary>
        '''     Information type <decimal>. Cannot be empty.
        '''     The maximum length of this information will be 18.
        ''' </summary>
        Public Property Context As Decimal

        ''' <summary>
        '''     Information type <string>. Can be empty.
        '''     The maximum length of this information will be 50.
        ''' </summary>
        Public Property ContextDescription As String
    End Class

	Public Class MultipleCreateNewVersionResult
		''' <summary>
		''' Nothing until assigned, so check it before reading.
		''' </summary>
		Public Property FailedSpecifications As List(Of String)
	End Class
	''' <summary>
	''' Count is nullable and held apart from Results, so it may be absent or differ from
	''' Results.Count. Neither field is initialized.
	''' </summary>
	Public Class ODataResult(Of T)
		Public Results As List(Of T)
		Public Count As Long?
	End Class

	Public Class SpecificationUnits
		Public Property Units() As List(Of String)
		Public Property ToUnits() As List(Of String)
    End Class

End Namespace
