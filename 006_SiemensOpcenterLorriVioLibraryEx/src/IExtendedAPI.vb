Imports RnD.Common.Enums
Imports RnD.Model

''' <summary>
''' Contract that custom functions reach through ExtendedCustomFunction.API, adding info field,
''' attribute, formatting, status and sample helpers on top of IAdvancedAPI. Info fields are
''' looked up by the ShortDesc of their input entity, and attributes by their own ShortDesc.
''' Request and sample overloads exist side by side, plus an InfoCard overload for reading the
''' first info field. Members ending in Attribute return one String, while the plural forms
''' return a List(Of String) for the same lookup. SaveInfoField takes optional aProtect and
''' aHide arguments that default to ThreeState.NotSet, so existing callers may pass only the
''' entity, ShortDesc and value.
''' </summary>
Public Interface IExtendedAPI
	Inherits RnD.API.IAdvancedAPI

#Region "InfoField Specific"

#Region "Get"

	''' <summary>
	''' Get the parent InfoField of a Request
	''' </summary>
	''' <param name="aRequest">The request to get the parent of</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetParentRequestId(aRequest As IRequest) As Decimal?

	''' <summary>
	''' Gets the first InfoField of a specific Inputentity with an Inputentities ShortDesc 
	''' </summary>
	''' <param name="aRequest">The request where the InfoField is stored</param>
	''' <param name="aIeShortDesc">The ShortDesc of the Inputentity to get</param>
	''' <remarks></remarks>
	Function GetFirstInfoField(aRequest As IRequest, aIeShortDesc As String) As IInfoField

	''' <summary>
	''' Gets the first InfoField of a specific Inputentity with an Inputentities ShortDesc 
	''' </summary>
	''' <param name="aSample">The sample where the InfoField is stored</param>
	''' <param name="aIeShortDesc">The ShortDesc of the Inputentity to get</param>
	''' <remarks></remarks>
	Function GetFirstInfoField(aSample As ISample, aIeShortDesc As String) As IInfoField

	''' <summary>
	''' Gets the first InfoField of an InfoCard with an Inputentities ShortDesc 
	''' </summary>
	''' <param name="aInfoCard">The InfoCard where the InfoField is stored</param>
	''' <param name="aIeShortDesc">The ShortDesc of the Inputentity to get</param>
	''' <remarks></remarks>
	Function GetFirstInfoField(aInfoCard As IInfoCard, aIeShortDesc As String) As IInfoField

	''' <summary>
	''' Get an InfoField of a Request, by specifying the TaskDef and Inputentity ShortDesc
	''' </summary>
	''' <param name="aRequestId">The Request ID</param>
	''' <param name="aIeShortDesc">The short description of the page to retrieve</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetRequestInfoField(aRequestId As Decimal, aIeShortDesc As String) As String

	''' <summary>
	''' Get an InfoField of a Sample, by specifying the Inputentity ShortDesc
	''' </summary>
	''' <param name="aSampleId">The Sample ID</param>
	''' <param name="aIeShortDesc">The short description of the page to retrieve</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetSampleInfoField(aSampleId As Decimal, aIeShortDesc As String) As String

	''' <summary>
	''' Get an Infofield of a Worksheet by the InputEntity short desc
	''' </summary>
	''' <param name="aWorksheetId">The ID of the worksheet in sheetplan</param>
	''' <param name="aIeShortDesc">InputEntity short desc</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetWorksheetInfoField(aWorksheetId As Decimal, aIeShortDesc As String) As String

	''' <summary>
	''' Returns the postaction setting of an InfoField
	''' </summary>
	''' <param name="aInfoField">The InfoField to evaluate</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetInfoFieldPostAction(aInfoField As IInfoField) As String

#End Region

#Region "Modification"

	''' <summary>
	''' saves a string value into an infofield
	''' </summary>
	''' <param name="aRequest">The request to which the value shall be saved.</param>
	''' <param name="aIeShortDesc">The ShortDesc of the Inputentity of such type to save the value to.</param>
	''' <param name="aValue">The value to save.</param> 
	Sub SaveInfoField(aRequest As IRequest, aIeShortDesc As String, aValue As String, Optional aProtect As ThreeState = ThreeState.NotSet, Optional aHide As ThreeState = ThreeState.NotSet)

	''' <summary>
	''' saves a string value into an infofield
	''' </summary>
	''' <param name="aSample">The sample to which the value shall be saved.</param>
	''' <param name="aIeShortDesc">The ShortDesc of the Inputentity of such type to save the value to.</param>
	''' <param name="aValue">The value to save.</param> 
	Sub SaveInfoField(aSample As ISample, aIeShortDesc As String, aValue As String, Optional aProtect As ThreeState = ThreeState.NotSet, Optional aHide As ThreeState = ThreeState.NotSet)

#End Region

#End Region

#Region "Attribute Specific"

	''' <summary>
	''' Get an Attribute of a Request, by specifying the page and group ShortDescs
	''' </summary>
	''' <param name="aRequestId">The Request ID</param>
	''' <param name="aAuShortDesc">The short description of the Attribute to retrieve</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetRequestAttribute(aRequestId As Decimal, aAuShortDesc As String) As String

	''' <summary>
	''' Get an Attribute of a Sample, by specifying the page and group ShortDescs
	''' </summary>
	''' <param name="aSampleId">The Sample ID</param>
	''' <param name="aAuShortDesc">The short description of the Attribute to retrieve</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetSampleAttribute(aSampleId As Decimal, aAuShortDesc As String) As String

	''' <summary>
	''' Gets the text of an attribute attached to a method type
	''' </summary>
	''' <param name="aMtId">The ID of the method to evaluate</param>
	''' <param name="aAuShortdesc">The shortdesc of the attribute to get the value of</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetMtAttribute(aMethod As Decimal, aMethodTypeVersion As Decimal, aAuShortDesc As String) As String

	''' <summary>
	''' Gets the text of an attribute attached to a method type
	''' </summary>
	''' <param name="aMtId">The ID of the method to evaluate</param>
	''' <param name="aAuShortdesc">The shortdesc of the attribute to get the value of</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetMtAttributes(aMethod As Decimal, aMethodTypeVersion As Decimal, aAuShortDesc As String) As List(Of String)

	''' <summary>
	''' Gets the text of an attribute attached to a sampletype
	''' </summary>
	''' <param name="aSampleType">The ID of the sample to evaluate</param>
	''' <param name="aAuShortdesc">The shortdesc of the attribute to get the value of</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetSampleTypeAttribute(aSampleType As Decimal, aSampleTypeVersion As Decimal, aAuShortDesc As String) As String

	''' <summary>
	''' Gets the text of an attribute attached to a Parameter Profile
	''' </summary>
	''' <param name="aPpId">The ID of the PP to evaluate</param>
	''' <param name="aAuShortdesc">The shortdesc of the attribute to get the value of</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetParameterProfileAttributes(aPp As Decimal, aVersion As Decimal, aAuShortDesc As String) As List(Of String)

	''' <summary>
	''' Gets the text of an attribute attached to a Parameter Profile
	''' </summary>
	''' <param name="aPpId">The ID of the PP to evaluate</param>
	''' <param name="aAuShortdesc">The shortdesc of the attribute to get the value of</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetParameterProfileAttribute(aPp As Decimal, aVersion As Decimal, aAuShortDesc As String) As String

	''' <summary>
	''' Gets the text of an attribute attached to an Instance Parameter Group
	''' </summary>
	''' <param name="aSampleId">The ID of the ParameterGroup's Sample to evaluate</param>
	''' <param name="aPg">The ID of the ParameterGroup to evaluate</param>
	''' <param name="aPgNode">The NODE.ID of the ParameterGroup to be searched</param>
	''' <param name="aAuShortdesc">The shortdesc of the attribute to get the value of</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetParameterGroupAttribute(aSample As Decimal, aPg As Decimal, aPgNode As Decimal, aAuShortDesc As String) As String

	''' <summary>
	''' Gets the text of an attribute attached to an Instance Parameter
	''' </summary>
	''' <param name="aSampleId">The ID of the Parameter's Sample to evaluate</param>
	''' <param name="aPg">The ID of the Parameter's ParameterGroup to evaluate</param>
	''' <param name="aPgNode">The NODE.ID of the Parameter's ParameterGroup to be searched</param>
	''' <param name="aPa">The ID of the Parameter to evaluate</param>
	''' <param name="aPaNode">The NODE.ID of the Parameter to be searched</param>
	''' <param name="aAuShortdesc">The shortdesc of the attribute to get the value of</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetParameterAttribute(aSample As Decimal, aPg As Decimal, aPgNode As Decimal, aPa As Decimal, aPaNode As Decimal, aAuShortDesc As String) As String

	''' <summary>
	''' Gets the text of an attribute attached to an InstanceParameter
	''' </summary>
	''' <param name="aPa">The InstanceParameter to evaluate</param>
	''' <param name="aAuShortdesc">The shortdesc of the attribute to get the value of</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetParameterAttribute(aPa As IParameter, aAuShortDesc As String) As String

	''' <summary>
	''' Gets the text of an attribute attached to a Parameter Definition
	''' </summary>
	''' <param name="aPr">The ID of the Parameter Definition to evaluate</param>
	''' <param name="aVersion">The version of the Parameter Definition to evaluate</param>
	''' <param name="aAuShortdesc">The shortdesc of the attribute to get the value of</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetParameterDefAttribute(aPr As Decimal, aVersion As Decimal, aAuShortDesc As String) As String

	''' <summary>
	''' Gets the text of an attribute attached to a Parameter Definition
	''' </summary>
	''' <param name="aPr">The ID of the Parameter Definition to evaluate</param>
	''' <param name="aVersion">The version of the Parameter Definition to evaluate</param>
	''' <param name="aAuShortdesc">The shortdesc of the attribute to get the value of</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function GetParameterDefAttributes(aPr As Decimal, aVersion As Decimal, aAuShortDesc As String) As List(Of String)

	''' <summary>
	''' Saves the text of an attribute attached to a request
	''' </summary>
	''' <param name="aRequestId">The ID of the request to be evaluated</param>
	''' <param name="aAuShortdesc">The shortdesc of the attribute to be modified</param>
	''' <param name="aValue">The value that must be saved</param>
	''' <remarks></remarks>
	Sub SaveRequestAttribute(aRequestId As Decimal, aAuShortDesc As String, aValue As String)

	''' <summary>
	''' Saves the text of an attribute attached to a sample
	''' </summary>
	''' <param name="aSampleId">The ID of the sample to be evaluated</param>
	''' <param name="aAuShortdesc">The shortdesc of the attribute to be modified</param>
	''' <param name="aValue">The value that must be saved</param>
	''' <remarks></remarks>
	Sub SaveSampleAttribute(aSampleId As Decimal, aAuShortDesc As String, aValue As String)

	''' <summary>
	''' Saves the text of an attribute attached to an instance parameter group
	''' </summary>
	''' <param name="aPg">A IParameterGroup object to be evaluated</param>
	''' <param name="aAuShortdesc">The shortdesc of the attribute to be modified</param>
	''' <param name="aValue">The value that must be saved</param>
	''' <remarks></remarks>
	Sub SaveParameterGroupAttribute(aPg As IParameterGroup, aAuShortDesc As String, aValue As String)

	''' <summary>
	''' Saves the text of an attribute attached to an instance parameter
	''' </summary>
	''' <param name="aPa">The Instance Parameter entity to be modified</param>
	''' <param name="aAuShortdesc">The shortdesc of the attribute to be modified</param>
	''' <param name="aValue">The value that must be saved</param>
	''' <remarks></remarks>
	Sub SaveParameterAttribute(aPa As IParameter, aAuShortDesc As String, aValue As String)

	''' <summary>
	''' Saves the text of an attribute attached to a method
	''' </summary>
	''' <param name="aMe">A IMethod object to be evaluated</param>
	''' <param name="aAuShortdesc">The shortdesc of the attribute to be modified</param>
	''' <param name="aValue">The value that must be saved</param>
	''' <remarks></remarks>
	Sub SaveMethodAttribute(aMe As IMethod, aAuShortDesc As String, aValue As String)

	''' <summary>
	''' Saves the sampling date attribute to a request
	''' </summary>
	''' <param name="aRq">A Request object to be evaluated</param>
	''' <param name="aSamplingDate">The date of sampling to be set</param>
	''' <remarks></remarks>
	Sub SaveRqSamplingDate(aRq As IRequest, aSamplingDate As Date)

	''' <summary>
	''' Saves the sampling date attribute to a request
	''' </summary>
	''' <param name="aRq">A Request object to be evaluated</param>
	''' <param name="aReferenceDate">The calculate the delta between the samples and the mask</param>
	''' <param name="aReferenceDate">The calculate the delta between the samples and the mask</param>
	''' <remarks></remarks>
	Sub SaveRqMaskValue(aRq As IRequest, aReferenceDate As DateTime, aUniqueCodeMask As String)


#Region "Gets"

	''' <summary>
	''' Gets the String representation of a float number with the provided format mask
	''' </summary>
	''' <param name="aValue">number to format</param>''' 
	''' <param name="aFormat">Format in Rnd numeric format ( ie. 8:4A )</param>
	''' <returns>String representation of a formatted number</returns>
	''' <remarks>All No. Nulls is taken into account</remarks>
	Function FormatResult(aValue As Double?, aFormat As String) As String

	''' <summary>
	''' Life cycle counterpart of GetStatusShortDesc. It takes a nullable ID, so callers can
	''' pass an unset value directly.
	''' </summary>
	Function GetLifeCycleShortDesc(aLifeCycleID As System.Nullable(Of Decimal)) As String

	''' <summary>
	''' Returns a Status Short Description from a provided StatusId
	''' </summary>
	''' <param name="aStatusID">The ID of the Status entity</param>
	''' <returns>The Short Description (STATUS_SHORT_DESC) or Nothing if nothing found</returns>
	''' <remarks></remarks>
	Function GetStatusShortDesc(aStatusID As System.Nullable(Of Decimal)) As String

#End Region

#Region "Modification"

#End Region

	''' <summary>
	''' Assigns a sample to a request
	''' </summary>
	''' <param name="aRequest">Request to assign the sample to</param>
	''' <param name="aSampleType">A Sample type templateinfo</param>
	''' <returns></returns>
	''' <remarks>A sample is not assigned if (for now) a sample already exists for the request</remarks>
	Function AssignSample(aRequest As IRequest, aSampleType As ITemplateInfo) As ISample

#End Region

End Interface
