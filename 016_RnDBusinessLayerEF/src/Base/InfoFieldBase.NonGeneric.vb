Imports System.Globalization
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports LorriVio.Logger
Imports RnD.BusinessLayer.Interfaces

Namespace Base
Public MustInherit Class InfoFieldBase
    Inherits BusinessObject

#Region " Declarations "
	Protected Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(InfoFieldBase))

    Private mInfoFieldValueList As InfoFieldDefinition.InfoFieldDefinitionValueList
#End Region

#Region " Constructors "

    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)

    End Sub

#End Region

#Region " Methods "


    Friend Overridable Function OverruleAdditionalInfoFieldValues(ByVal aIpIe As RndvIpIe, ByVal aInfoField As RndvIe) As RndvIe
        Return aInfoField
    End Function

    ''' <summary>
    ''' Saves the changed value of one info field.
    ''' </summary>
    Friend MustOverride Sub Update(aNewInfoFieldDTO As InfoFieldDTO, aOldInfoFieldDTO As InfoFieldDTO)

    ''' <summary>
    ''' Checks that every field that needs a comment has one.
    ''' </summary>
    Friend MustOverride Sub CheckCommentRequired(aInfoFields As List(Of InfoFieldFullDTO), aParentId As Decimal?)

    ''' <summary>
    ''' Creates the field of the parent type for a field of the info profile.
    ''' </summary>
    Friend MustOverride Function CreateInfoField(aInfoCardStub As InfoCardStub, aInfoFieldDefinition As RndvIe, aInfoProfileInfoField As RndvIpIe, aInfoFieldNodeNumber As Decimal, aDefaultSettings As RndvObjects, aInfoFieldDefinitionVersion As Decimal) As InfoFieldFullDTO

    Friend MustOverride Function UpdateInfoField(aInfoFieldStub As InfoFieldStub, aComparisonResult As KellermanSoftware.CompareNetObjects.ComparisonResult) As InfoFieldDTO

    Protected MustOverride Function GetInfoFieldDefaultValue(aInfoFieldDefinition As RndvIe, aParentId As Decimal, aParentTemplateId As Decimal, aParentTemplateVersion As Decimal) As String

    Friend MustOverride Sub AttachDocuments(ByRef lInfoFieldDto As InfoFieldDTO, Optional aHeadersOnly As Boolean = False)

    ''' <summary>
    ''' Copies the fields of one card from one parent to another.
    ''' </summary>
    Friend Overridable Function CopyInfoFields(aInfoCard As Decimal, aInfoCardNode As Decimal, aSourceId As Decimal, aDestinationId As Decimal) As IEnumerable(Of InfoFieldFullDTO)
        Throw New NotSupportedException(GetTranslatedException("FeatureNotSupported"))
    End Function

    ''' <summary>
    ''' Creates full info field dto objects for a given info card stub using child info fields defined in the info profile
    ''' </summary>
    ''' <param name="aInfoCardStub"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
	Friend Function CreateInfoCardDetails(ByVal aInfoCardStub As InfoCardStub) As IEnumerable(Of InfoFieldFullDTO)
		Dim counter As Integer = 0

		Dim infoFields = New List(Of InfoFieldFullDTO)()

		'Retrieve the info field object state list
		Dim objState = Session.Cache.GetRndvObjects(ObjectType.InfoField, Session.Context)

		'Retrieve info field definitions
		Dim infoFieldDefs = (From lIpie In Session.Context.RndvIpIe Where lIpie.IP = aInfoCardStub.ID AndAlso (lIpie.VERSION = aInfoCardStub.InfoProfileVersion)).ToList()

		For Each iPie In infoFieldDefs.OrderBy(Function(x) x.POSITION)

			'Retrieve info field lattest version
			Dim lInfoFieldDef As RndvIe = GetInfoFieldDefinition(iPie)

			If (lInfoFieldDef IsNot Nothing) Then

				'Overrule the info field definition with values from the info profile
				Dim lInfoField As RndvIe = GetOverruledInfoField(iPie, lInfoFieldDef.VERSION)

				'Create info field full objects
				counter = counter + 1000000
				Dim lInfoFieldFullDTO As InfoFieldFullDTO = CreateInfoField(aInfoCardStub, lInfoField, iPie, counter, objState, lInfoFieldDef.VERSION)

				lInfoFieldFullDTO.LookUpPtr = lInfoFieldDef.LOOK_UP_PTR_IE
				lInfoFieldFullDTO.PostAction = lInfoFieldDef.POSTACTION_CF
				lInfoFieldFullDTO.ValidationCF = lInfoFieldDef.VALID_CF
				lInfoFieldFullDTO.Format = lInfoFieldDef.FORMAT
				lInfoFieldFullDTO.RadioButtonGroup = lInfoFieldDef.RADIO_BUTTON_GROUP
				lInfoFieldFullDTO.Documents = New List(Of RnD.BusinessLayer.Interfaces.Model.DocumentDTO)()

				infoFields.Add(lInfoFieldFullDTO)
			End If
		Next

		Return infoFields
	End Function

	''' <summary>
	''' Retrieves the info field definition for a child info field defined in the info profile
	''' </summary>
	''' <param name="ipie"></param>
	''' <remarks></remarks>
	Public Function GetInfoFieldDefinition(ipie As RndvIpIe) As RndvIe

		' A missing version is a configuration error and stops the whole card. An inactive version
		' only logs and skips the field.
		If (ipie.IE_VERSION Is Nothing) Then
			Throw New BusinessException(String.Format(GetTranslatedException("InfoFieldNoVersion"), ipie.DSP_TITLE))
		End If

		Dim lInfoFieldDef As RndvIe = Nothing

		' retrieve infofield for given version
		If (ipie.IE_VERSION < 0) Then
			' retrieve latest version for info field
			Dim objectVersion As ObjectVersion = Session.Cache.InfoFieldVersionCache.GetOrAdd(ipie.IE, Function(aType) VersionValidator.TryGetActiveVersion(Of RndvIe)(ipie.IE, ipie.IE_VERSION.Value))

			' Version 0 is treated the same as no active version.
			If (objectVersion Is Nothing) OrElse (objectVersion.Version = 0) Then
				' no active version found -> Log error
				Dim infocardName = (From lParentShortDesc In Session.Context.RndvIp Where lParentShortDesc.IP = ipie.IP Select lParentShortDesc.SHORT_DESC).FirstOrDefault()
				Dim infoFieldName = (From lChildShortDesc In Session.Context.RndvIe Where lChildShortDesc.IE = ipie.IE Select lChildShortDesc.SHORT_DESC).FirstOrDefault()

				Log.Error($"There is no active version of Info Field {infoFieldName}. Child Info Field cannot be created for Info Card {infocardName}.")
                ' Returning Nothing makes CreateInfoCardDetails skip this field instead of failing
                ' the card.
                Return Nothing
			End If

			lInfoFieldDef = Session.Context.RndvIe.FindFast(Session.Context, ipie.IE, objectVersion.Version)
		Else
            ' retrieve specified version for info field
            Dim activeVersion As ObjectVersion = VersionValidator.TryGetActiveVersion(Of RndvIe)(ipie.IE, ipie.IE_VERSION.Value)
            ' A pinned version is used only while it is active.
            If (activeVersion Is Nothing) OrElse (Not activeVersion.IsActive) Then
                ' version not active -> Log error
                Dim infocardName = (From lParentShortDesc In Session.Context.RndvIp Where lParentShortDesc.IP = ipie.IP Select lParentShortDesc.SHORT_DESC).FirstOrDefault()
                Dim infoFieldName = (From lChildShortDesc In Session.Context.RndvIe Where lChildShortDesc.IE = ipie.IE Select lChildShortDesc.SHORT_DESC).FirstOrDefault()

                Log.Error($"Version {ipie.IE_VERSION} of Info Field {infoFieldName} is not active. Child Info Field cannot be created for Info Card {infocardName}.")
                Return Nothing
			End If

			lInfoFieldDef = Session.Context.RndvIe.FindFast(Session.Context, ipie.IE, ipie.IE_VERSION)
		End If

		Return lInfoFieldDef

	End Function

	''' <summary>
	''' Overrules values defined in the info profile
	''' </summary>
	''' <param name="aIpIe">RndvIpIe</param>
	''' <param name="aVersion">Version used to retrieve info field definition</param>
	''' <returns>Overruled info field</returns>
	''' <remarks></remarks>
	Protected Function GetOverruledInfoField(ByVal aIpIe As RndvIpIe, ByVal aVersion As Decimal) As RndvIe

		' The cache is keyed by the card entry, not by the version, so the first version loaded
		' for an entry is reused for the rest of the session cache's life.
		Dim lInfoField As RndvIe = Session.Cache.InfoFieldCache.GetOrAdd(aIpIe, Function(x) Session.Context.RndvIe.FindAsNoTracking(Session, aIpIe.IE, aVersion)).CreateCopy(Session)
		If lInfoField Is Nothing Then
			Throw New BusinessException(String.Format(CustomConstants.Culture, "The InfoField with the Username: ""{0}"" and Version: ""{1}"" was not found", aIpIe.IE, aIpIe.VERSION), BusinessError.NotFound)
		End If


		' NoEdit means the card keeps the definition's setting. Any other state overrides it.
		If aIpIe.IS_PROTECTED <> ThreeState.NotSpecified Then
			lInfoField.IS_PROTECTED = aIpIe.IS_PROTECTED
		End If

		If aIpIe.MANDATORY <> ThreeState.NotSpecified Then
			lInfoField.MANDATORY = aIpIe.MANDATORY
		End If

		If aIpIe.HIDDEN <> ThreeState.NotSpecified Then
			lInfoField.HIDDEN = aIpIe.HIDDEN
		End If

		' This hook runs after the three-state overrides and before the display type check below,
		' so a derived class can change the display type that check sees.
		lInfoField = OverruleAdditionalInfoFieldValues(aIpIe, lInfoField)

		' Checkbox and radio button values are always stored as "1"/"0" text with a matching 1/0
		' float. When the card leaves the value at NoEdit or empty, the value is forced to "0" and
		' the definition's own default value is not kept.
		If (lInfoField.DSP_TP = DisplayType.Checkbox) OrElse (lInfoField.DSP_TP = DisplayType.RadioButton) Then
			If Not aIpIe.IEVALUE = ThreeState.NotSpecified.GetDescription And Not aIpIe.IEVALUE = Nothing Then
				lInfoField.DEF_VAL_TP = aIpIe.DEF_VAL_TP
				lInfoField.DEF_AU_LEVEL = aIpIe.DEF_AU_LEVEL
				lInfoField.IEVALUE = If(aIpIe.IEVALUE = ThreeState.Yes.GetDescription, "1", "0")
				lInfoField.IEVALUEF = If(aIpIe.IEVALUE = ThreeState.Yes.GetDescription, 1, 0)
			Else
				lInfoField.IEVALUE = "0"
				lInfoField.IEVALUEF = 0
			End If
		Else
			' Default type, authorization level and value are replaced together. So a card that
			' sets only a default type also replaces the definition value with its own, possibly
			' empty, value.
			If (aIpIe.DEF_VAL_TP <> DefaultValueType.Undefined) Or (Not String.IsNullOrEmpty(aIpIe.IEVALUE)) Then
				lInfoField.DEF_VAL_TP = aIpIe.DEF_VAL_TP
				lInfoField.DEF_AU_LEVEL = aIpIe.DEF_AU_LEVEL
				lInfoField.IEVALUE = aIpIe.IEVALUE
			End If
		End If

		Dim infovalueF = GetLookUpValueF(lInfoField)
		' The lookup float replaces IEVALUEF only when a matching lookup entry exists. Otherwise
		' the float set above, or the definition's float, stays.
		lInfoField.IEVALUEF = If(infovalueF, lInfoField.IEVALUEF)

		Return lInfoField
	End Function


#End Region

#Region "Protected methods"


	''' <summary>
	''' Formats the string representation of a value
	''' </summary>
	''' <param name="aDataType">The info field data type</param>
	''' <param name="aFormat">The format to be used for formating</param>
	''' <param name="aValue">The original value that needs to be formated</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Protected Function FormatInfoFieldValue(ByVal aDataType As DataType, ByVal aFormat As String, ByVal aValue As String) As String
		Dim lValueStr As String
		If aDataType = DataType.AnyCharacter Then

			' An empty format falls back to fixed-length text. The first character picks the kind
			' of format, and the full string is passed on to the formatter.
			Dim lFormat = If(String.IsNullOrEmpty(aFormat), Format.FixedLengthText.GetDescription(), aFormat)
			Dim formatObj = ConversionFunctions.ConvertFormat(lFormat.Substring(0, 1))

			If formatObj = Format.FixedLengthText Then
				lValueStr = ValueFormatter.FormatResult(Nothing, aValue, lFormat).StringValue

			ElseIf formatObj = Format.Date Then
				lValueStr = aValue
			Else
				' This parses with the invariant culture. Non-numeric text raises a
				' FormatException, and Nothing converts to 0.
				Dim lDecimalValue = Convert.ToDecimal(aValue, CultureInfo.InvariantCulture)
				lValueStr = ValueFormatter.FormatResult(lDecimalValue, String.Empty, lFormat).StringValue
			End If


		ElseIf ((aDataType = DataType.R) OrElse (aDataType = DataType.U)) Then
			lValueStr = aValue

		ElseIf ((aDataType = DataType.FloatType) OrElse (aDataType = DataType.IntegerType)) Then
			Dim lValue As Decimal
			' TryParse here uses the current culture, unlike the invariant parse above. A value
			' that fails to parse yields an empty string plus a trace warning instead of an
			' exception.
			If Not Decimal.TryParse(aValue, lValue) Then
				Trace.WriteLine(String.Format(CustomConstants.Culture, "{0}#Value {1} could not be converted to a float", "Warning", aValue))
				lValueStr = String.Empty
			Else

				lValueStr = ValueFormatter.FormatResult(lValue, String.Empty, aFormat).StringValue
			End If

		Else
			lValueStr = aValue
		End If

		Return lValueStr
	End Function

	''' <summary>
	''' Loads dynamic attributes for an infofield
	''' </summary>
	''' <param name="aInfoField">Infofield object to be populated with dynamic attributes</param>
	''' <remarks>It is invoked at GetInfoCardInputDetails to optimize performance of this read operation</remarks>
	Protected Sub SetDynamicAttributeIds(ByVal aInfoField As InfoFieldFullDTO)
		'fill the dynamic attributes of the layout from specset
		If aInfoField.ParameterSpecSetGrid IsNot Nothing AndAlso aInfoField.ParameterSpecSetGrid.LayoutDetails IsNot Nothing AndAlso aInfoField.ParameterSpecSetGrid.LayoutDetails.Any(Function(x) DynamicAttributeUtils.IsDynamicAttributeColumn(x)) Then
			' Spec sets are loaded only when at least one layout column is a dynamic attribute
			' column.
			Dim AllSpecSets = DynamicAttributeUtils.GetConfigSpecSetsOfInfofield(Session, aInfoField.InfoCard, aInfoField.InfoCardVersion, aInfoField.ID)

			For Each layout As LayoutDetailDTO In aInfoField.ParameterSpecSetGrid.LayoutDetails
				If DynamicAttributeUtils.IsDynamicAttributeColumn(layout) Then
					' The list is rebuilt for each dynamic column, so earlier contents are
					' discarded.
					layout.DynamicAttributeIds = New List(Of ParameterDynamicAttributeHeaderDTO)()
					Dim attributeOrderNumber = DynamicAttributeUtils.GetDynamicAttributeOrderNumber(layout)

					For Each paramSpecset In aInfoField.ParameterSpecSetGrid.SpecSet
						'gets the correspondent dynamic attributes for the current parameter
						Dim AttributeIds As List(Of Decimal) = DynamicAttributeUtils.GetDynamicAttributeIdsForParameter(AllSpecSets, paramSpecset.ParameterDefinition, paramSpecset.Sequence, layout.Layout, attributeOrderNumber)
						'selects only one attribute depending on the current layout
						LoadPossibleDynamicAttributesInfoLayout(layout, AttributeIds, paramSpecset)
					Next
					'dyn attributes of added parameter
					Dim AllManualIpiePs = DynamicAttributeUtils.GetManualIpIePsList(AllSpecSets)
					For Each ipiePs In AllManualIpiePs
						LoadPossibleDynamicAttributesInfoLayoutForManualParameters(layout, ipiePs)
					Next
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Loads possible dynamic attributes for the a given infofield layout
	''' </summary>
	''' <param name="aLayout">Layout on wich dynamic attributes are added</param>
	''' <param name="aIds">List of dynamic attributes ids</param>
	Protected Sub LoadPossibleDynamicAttributesInfoLayout(aLayout As LayoutDetailDTO, aIds As List(Of Decimal), aParameter As ParameterPPSGFullDTO)
		Dim allAttribs As List(Of AttributeDTO) = aParameter.Attributes.ToList()
		' A parameter without attributes contributes nothing. Ids not found among its attributes
		' are skipped.
		If (allAttribs.Any()) Then
			For Each aid As Decimal In aIds
				Dim attrib As AttributeDTO = allAttribs.FirstOrDefault(Function(x) x.ID = aid)
				If (attrib IsNot Nothing) Then
					Dim newDynAttrib = New ParameterDynamicAttributeHeaderDTO With {.ID = aParameter.ParameterDefinition, .Sequence = aParameter.Sequence, .AttributeId = aid}
					aLayout.DynamicAttributeIds.Add(newDynAttrib)
					' When several layouts match the same attribute, the sequence of the last one
					' processed wins.
					attrib.Sequence = aLayout.Sequence
				End If
			Next
		End If

	End Sub

	Protected Sub LoadPossibleDynamicAttributesInfoLayoutForManualParameters(aLayout As LayoutDetailDTO, aIpIePs As RndvIpIePs)
		If aIpIePs.RndvIpIePsDa IsNot Nothing Then
			For Each att In aIpIePs.RndvIpIePsDa
				' Manually added parameters take every stored attribute without checking it
				' against the parameter's attributes.
				Dim newDynAttrib = New ParameterDynamicAttributeHeaderDTO With {.ID = aIpIePs.PR, .Sequence = aIpIePs.PR_SEQ, .AttributeId = att.AU}
				aLayout.DynamicAttributeIds.Add(newDynAttrib)
			Next
		End If
	End Sub

	''' <summary>
	''' get LookupValue if info field has info card value list registered. --> used for validation
	''' </summary>
	''' <param name="aRndvIe"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Protected Function GetLookUpValueF(aRndvIe As RndvIe) As Double?
		Dim ret As Double?

		' The format text after the lookup prefix character names the value list. A value with no
		' matching entry returns Nothing.
		If (Not String.IsNullOrEmpty(aRndvIe.FORMAT) AndAlso aRndvIe.FORMAT.StartsWith(Format.Lookup.GetDescription())) Then
			Dim lookupvalue = InfoCardValueList.GetLookUpValues(aRndvIe.FORMAT.Substring(1)).FirstOrDefault(Function(x) x.Value_S = aRndvIe.IEVALUE)
			ret = If(lookupvalue IsNot Nothing, lookupvalue.Value_F, Nothing)
		End If

		Return ret
	End Function

	''' <summary>
	''' Gets the InfoCard ValueList object
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend ReadOnly Property InfoCardValueList As InfoFieldDefinition.InfoFieldDefinitionValueList
		Get
			' The value list is created once per instance and reused for every later lookup.
			If mInfoFieldValueList Is Nothing Then
				mInfoFieldValueList = New InfoFieldDefinition.InfoFieldDefinitionValueList(Session)
			End If
			Return mInfoFieldValueList
		End Get
	End Property

#End Region

End Class
End Namespace
