' Translates layout column selectors into entity property names and classifies layout columns by
' the object type they read from. DetermineObjectType maps a LayoutDetailDTO to an ObjectType.
' GetEntityPropertyName and GetEntityPropertyNames then use that type either to pass the selector
' through unchanged or to look it up in one of four selector-to-property dictionaries. Each
' dictionary, and each dotted path it contains, is built on first use and cached in a private
' field, so an instance builds each one at most once. The shared helpers parse raw layout field
' strings of the form "prefix@value" into id lists, or test them for particular prefixed entries.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF

Namespace Layout

Public Class LayoutHelpers

    ''' <summary>
    ''' Backing fields for the lazily computed dotted paths below; Nothing means the value has not
    ''' been computed yet.
    ''' </summary>
    Private mSampleStatusDescription As String
    Private mMethodStatusDescription As String

    Private mLifeCycleDescription As String
    Private mCreatedByUsername As String

    ''' <summary>
    ''' Selector-to-property maps, filled on first access by the properties in the "Dictionary
    ''' creation" region and never rebuilt afterwards.
    ''' </summary>
    Private mSamplePropertyDictionary As Dictionary(Of String, String)
    Private mMethodPropertyDictionary As Dictionary(Of String, String)
    Private mCellPropertyDictionary As Dictionary(Of String, String)
    Private mWellPropertyDictionary As Dictionary(Of String, String)

    Public ReadOnly Property LifeCycleDescription() As String
        Get
            If mLifeCycleDescription Is Nothing Then
                ' Joins the name Utils.GetLocalizedPropertyName yields for the RndvLc navigation
                ' and the one for its DESCRIPTION member with ".", producing a "navigation.member"
                ' path that SamplePropertyDictionary stores under "LifeCycleDescription".
                mLifeCycleDescription = Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, RndvLc)(Function(x) x.RndvLc) & "." & Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x) x.RndvLc.DESCRIPTION)
            End If
            Return mLifeCycleDescription
        End Get
    End Property

    Public ReadOnly Property SampleStatusDescription() As String
        Get
            If mSampleStatusDescription Is Nothing Then
                ' Built the same way as LifeCycleDescription, but through the RndvSs navigation of
                ' SampleSequenceRecord; SamplePropertyDictionary stores it under
                ' "StatusDescription".
                mSampleStatusDescription = Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, RndvSs)(Function(x) x.RndvSs) & "." & Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x) x.RndvSs.DESCRIPTION)
            End If
            Return mSampleStatusDescription
        End Get
    End Property

    Public ReadOnly Property SampleCreatedByUsername() As String
        Get
            If mCreatedByUsername Is Nothing Then
                ' A fixed path rather than one built through Utils, yet it is cached like the
                ' others and lands under the "CreatedByUsername" key of SamplePropertyDictionary.
                mCreatedByUsername = "RndvUs.USERNAME"
            End If
            Return mCreatedByUsername
        End Get
    End Property

    Public ReadOnly Property MethodStatusDescription() As String
        Get
            If mMethodStatusDescription Is Nothing Then
                ' Same pattern as SampleStatusDescription, but rooted at RndvScMe, so method rows
                ' resolve status through their own navigation; MethodPropertyDictionary stores it
                ' under "StatusDescription".
                mMethodStatusDescription = Utils.GetLocalizedPropertyName(Of RndvScMe, RndvSs)(Function(x) x.RndvSs) & "." & Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x) x.RndvSs.DESCRIPTION)
            End If
            Return mMethodStatusDescription
        End Get
    End Property

    ''' <summary>
    ''' Maps a list of selectors in input order. Only Sample and SampleMethod are translated, so
    ''' MethodCell, rndv_scwell and rndv_vp raise BusinessException here even though
    ''' GetEntityPropertyName accepts them.
    ''' </summary>
    Friend Function GetEntityPropertyNames(aObjectType As ObjectType, aPropertySelectors As List(Of String)) As List(Of String)
        Dim res As List(Of String)

        If aObjectType = ObjectType.rndv_sm OrElse aObjectType = ObjectType.rndv_smpr Then
            ' The caller's list instance itself is returned, not a copy, so later changes to
            ' either list are visible through both.
            res = aPropertySelectors
        Else
            Dim lDictionary As Dictionary(Of String, String)
            Select Case aObjectType
                Case ObjectType.Sample
                    lDictionary = SamplePropertyDictionary
                Case ObjectType.SampleMethod
                    lDictionary = MethodPropertyDictionary
                Case Else
                    Throw New BusinessException(String.Format("ObjectType {0} is not supported by the LayoutHelper.", aObjectType.GetDescription))
            End Select
            ' The dictionary indexer throws KeyNotFoundException for any selector without an
            ' entry, and a null list makes Select throw ArgumentNullException. Example: {"ID",
            ' "Priority"} for Sample gives {"SC", "PRIORITY"}.
            res = aPropertySelectors.Select(Function(x) lDictionary(x)).ToList
        End If

        Return res
    End Function

    ''' <summary>
    ''' Single-selector counterpart of GetEntityPropertyNames, with wider coverage: it also passes
    ''' rndv_vp through and resolves MethodCell and rndv_scwell.
    ''' </summary>
    Friend Function GetEntityPropertyName(aObjectType As ObjectType, aPropertySelector As String) As String
        ' These kinds hold property names already, so the selector is returned as-is without any
        ' lookup.
        If aObjectType = ObjectType.rndv_sm OrElse aObjectType = ObjectType.rndv_smpr OrElse aObjectType = ObjectType.rndv_vp Then
            Return aPropertySelector
        End If

        Dim res As Dictionary(Of String, String)
        Select Case aObjectType
            Case ObjectType.Sample
                res = SamplePropertyDictionary
            Case ObjectType.SampleMethod
                res = MethodPropertyDictionary
            Case ObjectType.MethodCell
                res = CellPropertyDictionary
            Case ObjectType.rndv_scwell
                res = WellPropertyDictionary
            Case Else
                Throw New BusinessException(String.Format("ObjectType {0} is not supported by the LayoutHelper.", aObjectType.GetDescription))
        End Select
        ' Unknown selectors raise KeyNotFoundException. For example, rndv_scwell with "RowNumber"
        ' returns "ROWNR". rndv_wofv, which DetermineObjectType can return, has no case above and
        ' falls to the BusinessException.
        Return res(aPropertySelector)
    End Function

    ''' <summary>
    ''' Checks ComputedPropertyType first and consults ComputedTypeId only where the column type
    ''' alone does not decide the result.
    ''' </summary>
    Friend Function DetermineObjectType(aLayoutDetail As LayoutDetailDTO) As ObjectType
        Dim lType As LayoutColumnType = aLayoutDetail.ComputedPropertyType
        Dim lId As LayoutColumnId = aLayoutDetail.ComputedTypeId
        Select Case lType
            Case LayoutColumnType.SubmittedMethodJoinCalculatedFormulaResultValue
                ' Any id other than SubmittedMethod yields rndv_smpr, so an unexpected id here is
                ' never rejected.
                If lId = LayoutColumnId.SubmittedMethod Then
                    Return ObjectType.rndv_sm
                Else
                    Return ObjectType.rndv_smpr
                End If

            Case LayoutColumnType.CalculatedValuesByMethodCustomProcedure
                Return ObjectType.rndv_vp

            Case LayoutColumnType.ParameterGroupInfoFieldValue
                Return ObjectType.Sample

            Case LayoutColumnType.SampleWellInfoFieldValue
                Return ObjectType.rndv_scwell

            Case LayoutColumnType.WorkOrderInfoFieldValue
                Return ObjectType.rndv_wofv

            Case Else
                ' Column types without a dedicated case are classified purely by id. MeTp maps to
                ' SampleMethod, CellTp to MethodCell, and every other id is treated as a
                ' configuration error.
                Select Case lId
                    Case LayoutColumnId.MeTp
                        Return ObjectType.SampleMethod
                    Case LayoutColumnId.CellTp
                        Return ObjectType.MethodCell
                    Case Else
                        Throw New BusinessException(String.Format("Bad configuration!"))
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Collects the ids and names carried by layout fields of the form "PREFIX@value". For example,
    ''' "AU_VTP@12" adds 12 to AttributeIds, and "MA_VTP@Name" adds "Name" to MaterialProperties.
    ''' </summary>
    Public Shared Function AdditionalMappingFields(aLayoutFields As List(Of String)) As LayoutHelperResult
        Dim res As New LayoutHelperResult

        res.AttributeIds = New List(Of Decimal)
        res.InfoFieldIds = New List(Of Decimal)
        res.LocationTypeIds = New List(Of Decimal)
        res.MaterialAttributeIds = New List(Of Decimal)
        res.MaterialProperties = New List(Of String)

        ' All five lists are created before this check, so a null input still returns empty,
        ' non-null lists.
        If aLayoutFields Is Nothing Then Return res

        For Each f In aLayoutFields
            ' String.Equals compares ordinally, so prefix matching is case-sensitive. Fields whose
            ' prefix matches none of the five cases are skipped, and duplicates are added again.
            Dim pid As String = f.Split("@"c)(0)
            If String.Equals(pid, "AU_VTP") Then
                ' Conversion uses the invariant culture, so "1.5" parses the same on every
                ' machine; a non-numeric value throws FormatException, and a matching prefix
                ' without an "@" part throws IndexOutOfRangeException.
                res.AttributeIds.Add(Convert.ToDecimal(f.Split("@"c)(1), Globalization.CultureInfo.InvariantCulture))
            ElseIf String.Equals(pid, "IE_VTP") Then
                res.InfoFieldIds.Add(Convert.ToDecimal(f.Split("@"c)(1), Globalization.CultureInfo.InvariantCulture))
            ElseIf String.Equals(pid, "LO_VTP") Then
                res.LocationTypeIds.Add(Convert.ToDecimal(f.Split("@"c)(1), Globalization.CultureInfo.InvariantCulture))
            ElseIf String.Equals(pid, "MAAU_VTP") Then
                res.MaterialAttributeIds.Add(Convert.ToDecimal(f.Split("@"c)(1), Globalization.CultureInfo.InvariantCulture))
            ElseIf String.Equals(pid, "MA_VTP") Then
                ' Material properties are kept as strings, unlike the other four lists, which are
                ' converted to Decimal.
                res.MaterialProperties.Add(f.Split("@"c)(1))
            End If
        Next

        Return res
    End Function

    Shared Function IsCreatorUserNameRequired(aLayoutFields As List(Of String)) As Boolean
        If aLayoutFields IsNot Nothing Then
            For Each f In aLayoutFields
                Dim lSplit As String() = f.Split({"@"c})
                ' Fields with no "@" are skipped rather than indexed. Parts after the second "@"
                ' are ignored, so "x@CreatedByUsername@y" still matches.
                If lSplit.Count >= 2 Then
                    Dim lPrefix As String = lSplit(0)
                    Dim lId As String = lSplit(1)
                    ' Both parts are compared ordinally and case-sensitively, unlike
                    ' ContainsProperty, which ignores case.
                    If String.Equals(lPrefix, LayoutColumnType.LmsAnnotation.GetDescription) AndAlso String.Equals(lId, "CreatedByUsername") Then
                        Return True
                    End If
                End If
            Next
        End If

        Return False
    End Function

    Public Shared Function ContainsProperty(aPropertySelectors As List(Of String), aProperty As String, aLayoutColumnType As LayoutColumnType) As Boolean
        If aProperty Is Nothing OrElse aPropertySelectors Is Nothing OrElse Not aPropertySelectors.Any Then Return False
        ' Builds the expected "description@property" text from the column type and matches it with
        ' an invariant, case-insensitive comparison; for example, "status" finds "<desc>@Status".
        Return aPropertySelectors.Any(Function(x) x.Equals(String.Format("{0}@{1}", aLayoutColumnType.GetDescription, aProperty), StringComparison.InvariantCultureIgnoreCase))
    End Function

#Region "Dictionary creation"

    ''' <summary>
    ''' Keys are the selector names GetEntityPropertyName receives, and values are the property
    ''' names or dotted paths to use instead. Dictionary.Add throws ArgumentException on a repeated
    ''' key, so each key must appear once.
    ''' </summary>
    Private ReadOnly Property SamplePropertyDictionary() As Dictionary(Of String, String)
        Get
            If mSamplePropertyDictionary Is Nothing Then
                Dim lDictionary As New Dictionary(Of String, String)
                lDictionary.Add("ID", "SC")
                lDictionary.Add("ShortDescription", "SC_VALUE")
                ' Most values are fixed names, but this one and a few others come from
                ' Utils.GetLocalizedPropertyName, so they are fixed only when the dictionary is
                ' first built.
                lDictionary.Add("Description", Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x) x.DESCRIPTION))
                lDictionary.Add("CreationDate", "CREATION_DATE")
                lDictionary.Add("SampleTypeID", "ST")
                lDictionary.Add("SampleTypeShortDescription", Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x) x.ST_SHORT_DESC))
                lDictionary.Add("SampleTypeVersion", "ST_VERSION")
                lDictionary.Add("ShelfLifeValue", "SHELF_LIFE_VAL")
                lDictionary.Add("ShelfLifeUnit", "SHELF_LIFE_UNIT")
                lDictionary.Add("SamplingDate", "SAMPLING_DATE")
                lDictionary.Add("ExecutionStartDate", "EXEC_START_DATE")
                lDictionary.Add("ExecutionEndDate", "EXEC_END_DATE")
                lDictionary.Add("Priority", "PRIORITY")
                lDictionary.Add("LastComment", "LAST_COMMENT")
                lDictionary.Add("LabelFormat", "LABEL_FORMAT")
                lDictionary.Add("DescriptionDocument", Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x) x.DESCR_DOC))
                lDictionary.Add("DescriptionDocumentVersion", "DESCR_DOC_VERSION")
                lDictionary.Add("AllowAnyParameterProfile", "ALLOW_ANY_PP")
                lDictionary.Add("SampleClass", "SC_CLASS")
                ' Reading these properties here computes and caches their paths as a side effect,
                ' so the same strings are shared with any other caller.
                lDictionary.Add("LifeCycleDescription", LifeCycleDescription)
                lDictionary.Add("Status", "SS")
                lDictionary.Add("Date1", "DATE1")
                lDictionary.Add("Date2", "DATE2")
                lDictionary.Add("Date3", "DATE3")
                lDictionary.Add("Date4", "DATE4")
                lDictionary.Add("Date5", "DATE5")
                lDictionary.Add("StatusDescription", SampleStatusDescription)
                lDictionary.Add("CreatedByUsername", SampleCreatedByUsername)
                ' The field is assigned only after every entry has been added, so an exception
                ' partway through leaves it Nothing and the next access starts over.
                mSamplePropertyDictionary = lDictionary
            End If
            Return mSamplePropertyDictionary
        End Get
    End Property

    ''' <summary>
    ''' Used for rndv_scwell columns; only the two well coordinates are mapped.
    ''' </summary>
    Private ReadOnly Property WellPropertyDictionary() As Dictionary(Of String, String)
        Get
            If mWellPropertyDictionary Is Nothing Then
                Dim lDictionary As New Dictionary(Of String, String)
                lDictionary.Add("ColumnNumber", "COLNR")
                lDictionary.Add("RowNumber", "ROWNR")
                mWellPropertyDictionary = lDictionary
            End If
            Return mWellPropertyDictionary
        End Get
    End Property

    ''' <summary>
    ''' Used for SampleMethod columns. It shares several keys with the sample map ("Description",
    ''' "LastComment", "StatusDescription"), but some resolve differently because the method map is
    ''' rooted at RndvScMe.
    ''' </summary>
    Private ReadOnly Property MethodPropertyDictionary() As Dictionary(Of String, String)
        Get
            If mMethodPropertyDictionary Is Nothing Then
                Dim lDictionary As New Dictionary(Of String, String)
                lDictionary.Add("ShortDescription", Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x) x.ME_SHORT_DESC))
                lDictionary.Add("SampleId", "SC")
                lDictionary.Add("ParameterGroup", "PG")
                lDictionary.Add("ParameterGroupNode", "PGNODE")
                lDictionary.Add("Parameter", "PA")
                lDictionary.Add("ParameterNode", "PANODE")
                lDictionary.Add("MethodNode", "MENODE")
                lDictionary.Add("Reanalysis", "REANALYSIS")
                lDictionary.Add("Description", Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x) x.DESCRIPTION))
                lDictionary.Add("ExecutionStartDate", "EXEC_START_DATE")
                lDictionary.Add("ExecutionEndDate", "EXEC_END_DATE")
                lDictionary.Add("Unit", "UNIT")
                lDictionary.Add("LastComment", "LAST_COMMENT")
                lDictionary.Add("Format", "FORMAT")
                lDictionary.Add("ValueF", "VALUE_F")
                lDictionary.Add("ValueS", Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x) x.VALUE_S))
                lDictionary.Add("Version", "MT_VERSION")
                ' Unlike the sample map, this value is the name returned for RndvLc's own
                ' DESCRIPTION member and not a "navigation.member" path.
                lDictionary.Add("LifeCycleDescription", Utils.GetLocalizedPropertyName(Of RndvLc, String)(Function(x) x.DESCRIPTION))
                lDictionary.Add("ConfirmComplete", "CONFIRM_COMPLETE")
                lDictionary.Add("ManuallyEntered", "MANUALLY_ENTERED")
                lDictionary.Add("LogHistory", "LOG_HS")
                lDictionary.Add("StatusDescription", MethodStatusDescription)
                lDictionary.Add("ExecutorUsername", "EXECUTOR")
                lDictionary.Add("PlannedExecutorUsername", "PLANNED_EXECUTOR")
                lDictionary.Add("EquipmentDescription", "DESCRIPTION")
                lDictionary.Add("EquipmentShortDescription", "SHORT_DESC")
                lDictionary.Add("SampleShortDescription", "SC_VALUE")
                mMethodPropertyDictionary = lDictionary
            End If
            Return mMethodPropertyDictionary
        End Get
    End Property

    ''' <summary>
    ''' Used for MethodCell columns; "ValueS" is the only key, so any other cell selector raises
    ''' KeyNotFoundException in GetEntityPropertyName.
    ''' </summary>
    Private ReadOnly Property CellPropertyDictionary() As Dictionary(Of String, String)
        Get
            If mCellPropertyDictionary Is Nothing Then
                Dim lDictionary As New Dictionary(Of String, String)
                lDictionary.Add("ValueS", Utils.GetLocalizedPropertyName(Of RndvScMe, String)(Function(x) x.VALUE_S))
                mCellPropertyDictionary = lDictionary
            End If
            Return mCellPropertyDictionary
        End Get
    End Property

#End Region

End Class

End Namespace
