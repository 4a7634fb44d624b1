' Turns short code strings from stored data into members of the enums imported from
' RnD.Common.Enums. It also has one reverse conversion from AccessRight back to its letter, and a
' helper that formats a nullable Decimal as text. Each function is a standalone Select Case lookup
' whose Case Else returns the enum's Undefined member, so unknown, empty or Nothing input gives
' Undefined instead of throwing. Every function carries a DbFunction attribute naming a function
' in the "RnD.Model" namespace. Entity Framework can then translate calls made inside LINQ to
' Entities queries to that function, while the VB body runs only when the method is called on
' values in memory. No state is shared, so the functions can be called in any order.
Imports System.Data.Entity
Imports RnD.Common.Enums
Imports System.Runtime.CompilerServices

Namespace Enums
''' <summary>
''' Extension methods in Visual Basic must be declared in a Module, which is why these conversions
''' live here. Module members are implicitly Shared, and Public makes them callable unqualified
''' wherever the Enums namespace is imported, for example "kb".ConvertInputType().
''' </summary>
Public Module EdmFunctions

#Region "Conversions"

    ''' <summary>
    ''' The attribute's second argument is the name Entity Framework uses when it translates this
    ''' call inside a query. The body below is what executes for in-memory calls, so any change to
    ''' the codes here has to be matched by the function of the same name in the model.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertInputType")>
    <Extension>
    Public Function ConvertInputType(ByVal aValue As String) As InputType
        ' Under the default Option Compare Binary, matching is exact and case-sensitive, and no
        ' trimming is done here, so "KB" or "kb " return Undefined. A Nothing argument compares
        ' equal to an empty string in Visual Basic, and since no Case is empty it also falls
        ' through to Undefined.
        Select Case aValue
            ' Several of these two-letter codes ("pr", "eq", "me", "mt") also appear in
            ' ConvertSaveType with different targets. The same text therefore yields a different
            ' meaning depending on which converter the caller applies.
            Case "kb"
                Return InputType.Keyboard
            Case "dr"
                Return InputType.Driver
            Case "mt"
                Return InputType.InputMethodResult
            Case "pr"
                Return InputType.InputParameterResult
            Case "eq"
                Return InputType.Equipment
            Case "me"
                Return InputType.InputMethodProperty
            Case Else
                Return InputType.Undefined
        End Select
    End Function

    ''' <summary>
    ''' The four-letter codes ending in "au" map to the three attribute-based save targets, while
    ''' the two-letter ones overlap with ConvertInputType. For example, "pr" gives
    ''' SaveParameterResult here but InputParameterResult there.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertSaveType")>
    <Extension>
    Public Function ConvertSaveType(ByVal aValue As String) As SaveType
        Select Case aValue
            Case "ppau"
                Return SaveType.ParameterProfileAttribute
            Case "prau"
                Return SaveType.ParameterDefinitionAttribute
            Case "mtau"
                Return SaveType.MethodDefinitionAttribute
            Case "pr"
                Return SaveType.SaveParameterResult
            Case "eq"
                Return SaveType.Equipment
            Case "me"
                Return SaveType.SaveMethodProperty
            Case "mt"
                Return SaveType.SaveMethodResult
            ' "rd" exists only in this converter. Passed to ConvertInputType, the same string
            ' returns InputType.Undefined.
            Case "rd"
                Return SaveType.RawData

            Case Else
                Return SaveType.Undefined
        End Select
    End Function

    ''' <summary>
    ''' Each accepted letter maps to the enum member of the same name, so adding a member means
    ''' adding a matching Case. Lowercase letters such as "f" return Undefined under binary
    ''' comparison.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertCalculationMethod")>
    <Extension>
    Public Function ConvertCalculationMethod(ByVal aValue As String) As CalculationMethod
        Select Case aValue
            Case "F"
                Return CalculationMethod.F
            Case "L"
                Return CalculationMethod.L
            Case "H"
                Return CalculationMethod.H
            Case "A"
                Return CalculationMethod.A
            Case "C"
                Return CalculationMethod.C
            Case "N"
                Return CalculationMethod.N
            Case Else
                Return CalculationMethod.Undefined
        End Select
    End Function

    ''' <summary>
    ''' The query-side function name here is "ConvertDataTp", not the VB method name, so queries
    ''' bind to that spelling regardless of what the method is called.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertDataTp")>
    <Extension>
    Public Function ConvertDataType(ByVal aValue As String) As DataType
        Select Case aValue
            Case "A"
                Return DataType.AnyCharacter
            Case "D"
                Return DataType.DateType
            ' Letters do not always follow the member's initial. "M" is time because "T" is
            ' already taken by TemplateType, so reading a code from the member name is unreliable;
            ' check the table.
            Case "M"
                Return DataType.TimeType
            Case "I"
                Return DataType.IntegerType
            Case "F"
                Return DataType.FloatType
            Case "P"
                Return DataType.PasswordType
            Case "T"
                Return DataType.TemplateType
            Case "B"
                Return DataType.DocumentBlobType
            Case "W"
                Return DataType.FormulaWorkbenchType
            Case "R"
                Return DataType.R
            Case "U"
                Return DataType.U
            Case Else
                Return DataType.Undefined
        End Select
    End Function

    ''' <summary>
    ''' There are only three recognized codes. Any other value, including the lowercase "a", returns
    ''' DefaultValueType.Undefined.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertDefaultValueType")>
    <Extension>
    Public Function ConvertDefaultValueType(ByVal aValue As String) As DefaultValueType
        Select Case aValue
            Case "A"
                Return DefaultValueType.Attribute
            Case "F"
                Return DefaultValueType.Fixed
            Case "S"
                Return DefaultValueType.Standard
            Case Else
                Return DefaultValueType.Undefined
        End Select
    End Function

    <DbFunction("RnD.Model", "ConvertDisplayType")>
    <Extension>
    Public Function ConvertDisplayType(ByVal aValue As String) As DisplayType
        ' This is the only converter that trims its input before matching, so " B " still returns
        ' CheckBox. Trim of Nothing yields an empty string, which matches no Case and returns
        ' Undefined.
        Select Case Trim(aValue)
            ' Every uppercase letter from A to Z is assigned, so new display types use punctuation
            ' codes such as "@", "%", "#", "*", "+", "-" and "_". Each code must stay distinct,
            ' because the first matching Case wins.
            Case "@"
                Return DisplayType.ParameterProfileGrid
            Case "A"
                Return DisplayType.LinkedDocument
            Case "B"
                Return DisplayType.CheckBox
            Case "C"
                Return DisplayType.ComboBox
            Case "D"
                Return DisplayType.DropDownListBox
            Case "E"
                Return DisplayType.EmbeddedObject
            Case "F"
                Return DisplayType.FixedText
            Case "G"
                Return DisplayType.DateControl
            Case "H"
                Return DisplayType.HyperLink
            Case "I"
                Return DisplayType.EditField
            Case "J"
                Return DisplayType.MultiComboBox
            Case "K"
                Return DisplayType.CalculatedField
            Case "L"
                Return DisplayType.ListBox
            Case "M"
                Return DisplayType.EditMask0Parameter
            Case "N"
                Return DisplayType.DocumentIcon
            Case "O"
                Return DisplayType.OnDemand
            ' Letters here do not line up with ConvertCellType. "P" is PreLoaded here but Button
            ' there, and "E" is EmbeddedObject here but SpreadSheet there, so the two converters
            ' cannot be substituted for one another.
            Case "P"
                Return DisplayType.PreLoaded
            Case "Q"
                Return DisplayType.Table
            Case "R"
                Return DisplayType.RadioButton
            Case "S"
                Return DisplayType.SpinBox
            Case "T"
                Return DisplayType.TableInputCell0ResultControl
            Case "U"
                Return DisplayType.MultiLineEditField
            Case "V"
                Return DisplayType.DocumentListView
            Case "W"
                Return DisplayType.DocumentDetailedView
            Case "X"
                Return DisplayType.FWBMatrixView
            Case "Y"
                Return DisplayType.DateTimeControl
            Case "Z"
                Return DisplayType.RichTextBox
            Case "%"
                Return DisplayType.BillOfMaterial
            Case "#"
                Return DisplayType.Image
            Case "*"
                Return DisplayType.ComponentList
            Case "+"
                Return DisplayType.LookUpValues
            Case "-"
                Return DisplayType.Button
            Case "_"
                Return DisplayType.SpreadSheet
            Case Else
                Return DisplayType.Undefined
        End Select
    End Function

    ''' <summary>
    ''' It accepts the same eight two-letter codes as ConvertDelayUnit, but returns plural-named
    ''' FrequencyUnit members. For example, "DD" gives Days here and Day there.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertFrequencyUnit")>
    <Extension>
    Public Function ConvertFrequencyUnit(ByVal aValue As String) As FrequencyUnit
        Select Case aValue
            Case "MI"
                Return FrequencyUnit.Minutes
            Case "HH"
                Return FrequencyUnit.Hours
            Case "DD"
                Return FrequencyUnit.Days
            Case "WW"
                Return FrequencyUnit.Weeks
            Case "MM"
                Return FrequencyUnit.Months
            ' "MF" and "YF" are the fixed-period variants of "MM" and "YY". The second letter F is
            ' what separates them, so "MM" never returns FixedMonths.
            Case "MF"
                Return FrequencyUnit.FixedMonths
            Case "YY"
                Return FrequencyUnit.Years
            Case "YF"
                Return FrequencyUnit.FixedYears
            Case Else
                Return FrequencyUnit.Undefined
        End Select
    End Function

    ''' <summary>
    ''' "N" maps to Manual and "S" to CountBased, so these letters are codes rather than initials.
    ''' An empty or unknown value returns FrequencyType.Undefined.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertFrequencyType")>
    <Extension>
    Public Function ConvertFrequencyType(ByVal aValue As String) As FrequencyType
        Select Case aValue
            Case "A"
                Return FrequencyType.Always
            Case "O"
                Return FrequencyType.Once
            Case "N"
                Return FrequencyType.Manual
            Case "T"
                Return FrequencyType.TimeBased
            Case "S"
                Return FrequencyType.CountBased
            Case "C"
                Return FrequencyType.Custom
            Case Else
                Return FrequencyType.Undefined
        End Select
    End Function

    ''' <summary>
    ''' The Case order differs from ConvertFrequencyUnit ("WW" comes last). Since the cases are
    ''' mutually exclusive exact matches, the order has no effect on the result.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertDelayUnit")>
    <Extension>
    Public Function ConvertDelayUnit(ByVal aValue As String) As DelayUnit
        Select Case aValue
            Case "MI"
                Return DelayUnit.Minute
            Case "HH"
                Return DelayUnit.Hour
            Case "DD"
                Return DelayUnit.Day
            Case "MM"
                Return DelayUnit.Month
            Case "MF"
                Return DelayUnit.MonthFixed
            Case "YY"
                Return DelayUnit.Year
            Case "YF"
                Return DelayUnit.YearFixed
            Case "WW"
                Return DelayUnit.Week
            Case Else
                Return DelayUnit.Undefined
        End Select
    End Function

    <DbFunction("RnD.Model", "ConvertThreeState")>
    <Extension>
    Public Function ConvertThreeState(ByVal aValue As String) As ThreeState
        ' Only "0" and "1" produce a definite answer. "2", "", Nothing and any other text all
        ' return ThreeState.Undefined.
        Select Case aValue
            Case "0"
                Return ThreeState.No
            Case "1"
                Return ThreeState.Yes
            ' This branch returns the same value as Case Else, so removing or reordering it would
            ' not change any result.
            Case "2"
                Return ThreeState.Undefined
            Case Else
                Return ThreeState.Undefined
        End Select
    End Function

    <DbFunction("RnD.Model", "ConvertAllowModify")>
    <Extension>
    Public Function ConvertAllowModify(ByVal aValue As String) As AllowModify
        ' "#" and every unrecognized string both return AllowModify.Undefined, so the caller
        ' cannot tell a stored "#" from garbage by the result alone.
        Select Case aValue
            Case "1"
                Return AllowModify.Yes
            Case "0"
                Return AllowModify.No
            Case "#"
                Return AllowModify.Undefined
            Case Else
                Return AllowModify.Undefined
        End Select
    End Function

    ''' <summary>
    ''' Its codes are the inverse of ConvertAccessRightToString. A round trip such as "R" to Read
    ''' and back to "R" returns the original letter for the three recognized values.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertAccessRight")>
    <Extension>
    Public Function ConvertAccessRight(ByVal aValue As String) As AccessRight
        Select Case aValue
            Case "W"
                Return AccessRight.Write
            Case "R"
                Return AccessRight.Read
            Case "N"
                Return AccessRight.NoAccess
            Case Else
                Return AccessRight.Undefined
        End Select
    End Function
    ''' <summary>
    ''' This reverse mapping is not an extension method and carries the same query-side name as the
    ''' string-to-enum converter above. AccessRight.Undefined, or any other member, gives an empty
    ''' string, and feeding that empty string back through ConvertAccessRight returns Undefined
    ''' again, so the round trip is stable for all inputs.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertAccessRight")>
    Public Function ConvertAccessRightToString(ByVal aValue As AccessRight) As String
        Select Case aValue
            Case AccessRight.Write
                Return "W"
            Case AccessRight.Read
                Return "R"
            Case AccessRight.NoAccess
                Return "N"
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Only "1" and "0" are recognized, so inputs like "true", "Y" or "1 " all return
    ''' NullableBool.Undefined.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertNullableBool")>
    <Extension>
    Public Function ConvertNullableBool(ByVal aValue As String) As NullableBool
        Select Case aValue
            Case "1"
                Return NullableBool.True
            Case "0"
                Return NullableBool.False
            Case Else
                Return NullableBool.Undefined
        End Select
    End Function
    <DbFunction("RnD.Model", "ConvertAlignment")>
    <Extension>
    Public Function ConvertAlignment(ByVal aValue As String) As Alignment
        ' "L", "R" and "C" are matched exactly. Lowercase or padded values return
        ' Alignment.Undefined.
        Select Case aValue
            Case "L"
                Return Alignment.Left
            Case "R"
                Return Alignment.Right
            Case "C"
                Return Alignment.Center
            Case Else
                Return Alignment.Undefined
        End Select
    End Function

    ''' <summary>
    ''' The letters here differ from ConvertDisplayType in places ("P", "E"). Display-type letters
    ''' such as "H" or "Q" have no case here and return CellType.Undefined.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertCellType")>
    <Extension>
    Public Function ConvertCellType(ByVal aValue As String) As CellType
        Select Case aValue
            Case "F"
                Return CellType.FixedTextBox
            Case "S"
                Return CellType.SpinBox
            Case "I"
                Return CellType.SingleLineEditBox
            Case "L"
                Return CellType.ListBox
            Case "D"
                Return CellType.DropDownList
            Case "C"
                Return CellType.ComboBox
            Case "T"
                Return CellType.TableInput
            Case "B"
                Return CellType.CheckBox
            Case "A"
                Return CellType.LinkedDoc
            Case "K"
                Return CellType.CalculatedField
            Case "P"
                Return CellType.Button
            Case "R"
                Return CellType.RadioButton
            Case "M"
                Return CellType.EditMask
            Case "G"
                Return CellType.DateControl
            Case "Y"
                Return CellType.DateTimeControl
            Case "Z"
                Return CellType.RichTextBox
            Case "U"
                Return CellType.MultiLineEditBox
            Case "E"
                Return CellType.SpreadSheet
            Case "V"
                Return CellType.DocumentListView
            Case Else
                Return CellType.Undefined
        End Select
    End Function

    ''' <summary>
    ''' Codes vary in length and are compared as whole strings, so prefixes do not interfere: "lc"
    ''' gives LifeCycle and "lctype" gives LifeCycleType, whichever Case comes first.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertObjectType")>
    <Extension>
    Public Function ConvertObjectType(ByVal aValue As String) As ObjectType
        Select Case aValue
            Case "au"
                Return ObjectType.Attribute
            Case "dc"
                Return ObjectType.Document
            Case "ic"
                Return ObjectType.InfoCard
            Case "ii"
                Return ObjectType.InfoField
            Case "ie"
                Return ObjectType.InfoFieldDefinition
            Case "ip"
                Return ObjectType.InfoProfile
            Case "lc"
                Return ObjectType.LifeCycle
            Case "lctype"
                Return ObjectType.LifeCycleType
            Case "me"
                Return ObjectType.Method
            Case "pa"
                Return ObjectType.Parameter
            Case "pr"
                Return ObjectType.ParameterDefinition
            Case "pg"
                Return ObjectType.ParameterGroup
            Case "pp"
                Return ObjectType.ParameterProfile
            Case "rq"
                Return ObjectType.Request
            Case "rqic"
                Return ObjectType.RequestInfoCard
            Case "rqii"
                Return ObjectType.RequestInfoField
            Case "rt"
                Return ObjectType.RequestTemplate
            Case "rtcl"
                Return ObjectType.RequestTemplateClass
            Case "sc"
                Return ObjectType.Sample
            Case "st"
                Return ObjectType.SampleType
            Case "tk"
                Return ObjectType.Task
            Case "uc"
                Return ObjectType.UniqueCodeMask
            Case "up"
                Return ObjectType.UserProfile
            Case "sd"
                Return ObjectType.Study
            Case "pppr"
                Return ObjectType.ParameterProfileParameterDefinition
            Case "prmt"
                Return ObjectType.ParameterDefinitionMethodDefinition
            Case "mt"
                Return ObjectType.MethodDefinition
            Case "ws"
                Return ObjectType.Worksheet
            Case "wt"
                Return ObjectType.WorksheetType
            Case "wp"
                Return ObjectType.Workspace
            Case "pt"
                Return ObjectType.Protocol
            Case "cn"
                Return ObjectType.Condition
            Case "cs"
                Return ObjectType.ConditionSet
            Case "lo"
                Return ObjectType.Location
            Case "lotp"
                Return ObjectType.LocationType
            Case "sptp"
                Return ObjectType.SpecificationType
            Case "ptip"
                Return ObjectType.ProtocolInfoProfile
            Case "ptcs"
                Return ObjectType.ProtocolConditionSet
            Case "pttp"
                Return ObjectType.ProtocolTimePoint
            Case "ptcellip"
                Return ObjectType.ProtocolCellInfoProfile
            Case "ptcellpp"
                Return ObjectType.ProtocolCellParameterProfile
            Case "ptcellst"
                Return ObjectType.ProtocolCellSampleType
            Case "sdcellsc"
                Return ObjectType.StudyCellSample
            ' Both "us" here and "unit" further down return ObjectType.Unit. The mapping is
            ' therefore many-to-one, and the original code cannot be recovered from the enum
            ' value.
            Case "us"
                Return ObjectType.Unit
            Case "wsic"
                Return ObjectType.WorksheetInfoCard
            Case "wsii"
                Return ObjectType.WorksheetInfoField
            Case "cy"
                Return ObjectType.ChartType
            Case "ch"
                Return ObjectType.Chart
            Case "rqau"
                Return ObjectType.RequestAttribute
            Case "eq"
                Return ObjectType.Equipment
            Case "eqtp"
                Return ObjectType.EquipmentType
            Case "sp"
                Return ObjectType.Specification
            Case "fr"
                Return ObjectType.Frame
            Case "spii"
                Return ObjectType.SpecificationInfoField
            Case "en"
                Return ObjectType.Enquiry
            Case "ly"
                Return ObjectType.Layout
            Case "cp"
                Return ObjectType.Component
            Case "spcp"
                Return ObjectType.SpecificationComponent
            Case "fmcp"
                Return ObjectType.FormulationComponent
            Case "fmrcp"
                Return ObjectType.FormulationRolledupComponent
            Case "fmmatau"
                Return ObjectType.FormulationAttribute
            Case "fmmatpa"
                Return ObjectType.FormulationParameter
            Case "fmmatpc"
                Return ObjectType.FormulationPrice
            Case "fmmatcpa"
                Return ObjectType.FormulationCalculatedParameter
            Case "fmfav"
                Return ObjectType.FormulationFavorite
            Case "fmlyd"
                Return ObjectType.FormulationLayoutDetail
            Case "al"
                Return ObjectType.Allergen
            Case "sy"
                Return ObjectType.Synonym
            Case "is"
                Return ObjectType.InfoProfileWithSpecObjects
            Case "re"
                Return ObjectType.Requirements
            Case "fmmat"
                Return ObjectType.FmMaterial
            Case "enic"
                Return ObjectType.EnquiryInfoCard
            Case "enii"
                Return ObjectType.EnquiryInfoField
            Case "co"
                Return ObjectType.Contact
            Case "wf"
                Return ObjectType.WorkFlow
            Case "wfic"
                Return ObjectType.WorkflowInfoCard
            Case "wfii"
                Return ObjectType.WorkflowInfoField
            Case "wftp"
                Return ObjectType.WorkFlowTemplate
            Case "wsdt"
                Return ObjectType.WorksheetDetails
            Case "coimg"
                Return ObjectType.ContactImage
            Case "ss"
                Return ObjectType.Status
            Case "lctr"
                Return ObjectType.StatusTransition
            Case "gr"
                Return ObjectType.ComponentGroup
            Case "fn"
                Return ObjectType.ComponentFunction
            Case "pl"
                Return ObjectType.Plate
            Case "plic"
                Return ObjectType.PlateInfoCard
            Case "plii"
                Return ObjectType.PlateInfoField
            Case "plt"
                Return ObjectType.PlateType
            Case "plau"
                Return ObjectType.PlateAttribute
            ' This is the second code for ObjectType.Unit; see the "us" case above.
            Case "unit"
                Return ObjectType.Unit
            Case "pcau"
                Return ObjectType.PriceAttribute
            Case Else
                Return ObjectType.Undefined
        End Select
    End Function


    <DbFunction("RnD.Model", "ConvertLayoutType")>
    <Extension>
    Public Function ConvertLayoutType(ByVal aValue As String) As LayoutType
        ' The keys are mostly lowercase, but "Enquirylist" and "chStatisticsHeader" contain
        ' capitals. Under binary comparison, "enquirylist" returns LayoutType.Undefined.
        Select Case aValue
            Case "bomitemlist"
                Return LayoutType.BomitemList
            Case "bomheader"
                Return LayoutType.BomHeader
            Case "chlist"
                Return LayoutType.ChartList
            Case "dclist"
                Return LayoutType.DocumentList
            Case "dclistview"
                Return LayoutType.DocumentListView
            Case "eqlist"
                Return LayoutType.EquipmentList
            Case "eqintlist"
                Return LayoutType.EquipmentInterventionList
            Case "framelist"
                Return LayoutType.Framelist
            Case "melist"
                Return LayoutType.MethodList
            Case "materiallist"
                Return LayoutType.MaterialList
            Case "palist"
                Return LayoutType.ParameterList
            Case "pglist"
                Return LayoutType.ParameterGroupList
            ' The "rnd_" prefixed keys are the only ones with underscores, and they map to the two
            ' pivot-table header layouts.
            Case "rnd_rq_header"
                Return LayoutType.PivotTableRQHeader
            Case "rnd_sc_header"
                Return LayoutType.PivotTableSCHeader
            Case "rqcreate"
                Return LayoutType.RequestCreation
            Case "rqlist"
                Return LayoutType.RequestList
            Case "sccreate"
                Return LayoutType.SampleCreation
            Case "sclist"
                Return LayoutType.SampleList
            Case "scpaspec"
                Return LayoutType.SampleParameterSpecifications
            Case "sdcreate"
                Return LayoutType.StudyCreation
            Case "speclist"
                Return LayoutType.SpecificationList
            Case "specpplist"
                Return LayoutType.SpecificationParameterList
            Case "wscreate"
                Return LayoutType.WorkSheetCreation
            Case "wsdetails"
                Return LayoutType.WorkSheetDetails
            Case "wslist"
                Return LayoutType.WorkSheetList
            Case "iplist"
                Return LayoutType.InfoProfileList
            Case "pareanalysis"
                Return LayoutType.ParameterReanalysis
            Case "mereanalysis"
                Return LayoutType.MethodReanalysis
            Case "rqlistpaau"
                Return LayoutType.PivotTableParameterAttributes
            Case "Enquirylist"
                Return LayoutType.EnquiryList
            Case "complist"
                Return LayoutType.SpecificationComponentList
            Case "fmcreate"
                Return LayoutType.FormulationCreation
            Case "fmlist"
                Return LayoutType.FormulationList
            Case "fmnode"
                Return LayoutType.FormulationNode
            Case "component"
                Return LayoutType.ComponentListComponents
            Case "chStatisticsHeader"
                Return LayoutType.ChartStatistics
            Case "aulist"
                Return LayoutType.AttributeList
            Case "schlist"
                Return LayoutType.SchedulerList
            Case "schtlist"
                Return LayoutType.SchedulerTemplateList
            Case "pclist"
                Return LayoutType.Pricebook
            Case "atplist"
                Return LayoutType.AssignTestPlan
            Case "wflist"
                Return LayoutType.WorkflowList
            Case "plwell"
                Return LayoutType.PlateWell
            Case "pllist"
                Return LayoutType.PlateList
            Case "plcreate"
                Return LayoutType.PlateCreation
            Case "pamelist"
                Return LayoutType.ParameterMethodList
            Case Else
                Return LayoutType.Undefined
        End Select
    End Function

    <DbFunction("RnD.Model", "ConvertLookUpPtrIE")>
    <Extension>
    Public Function ConvertLookUpPtrIE(ByVal aValue As String) As LookUpPtrIE
        ' Unlike the one- and two-letter converters, this one matches full identifier strings.
        ' Anything outside these three, including a different casing, returns
        ' LookUpPtrIE.Undefined.
        Select Case aValue
            Case "RndtIeList"
                Return LookUpPtrIE.List
            Case "RndtIeSql"
                Return LookUpPtrIE.Sql
            Case "RndtIeSpin"
                Return LookUpPtrIE.Spin
            Case Else
                Return LookUpPtrIE.Undefined
        End Select
    End Function

    ''' <summary>
    ''' The query-side name "ConvertLookUpPtrMTCell" differs in casing from the VB method name
    ''' ConvertLookUpPtrMTCELL. The keys use "Rndv" and a lowercase tail, so "RndvMtCellList"
    ''' returns Undefined under binary comparison.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertLookUpPtrMTCell")>
    <Extension>
    Public Function ConvertLookUpPtrMTCELL(ByVal aValue As String) As LookUpPtrMTCELL
        Select Case aValue
            Case "RndvMtcelllist"
                Return LookUpPtrMTCELL.List
            Case "RndvMtcellsql"
                Return LookUpPtrMTCELL.Sql
            Case "RndvMtcellspin"
                Return LookUpPtrMTCELL.Spin
            Case Else
                Return LookUpPtrMTCELL.Undefined
        End Select
    End Function

    <DbFunction("RnD.Model", "ConvertArgumentValueType")>
    <Extension>
    Public Function ConvertArgumentValueType(ByVal aValue As String) As ArgumentValueType
        ' "S" returns StaticType and "F" returns FunctionBased. An unrecognized code returns
        ' ArgumentValueType.Undefined.
        Select Case aValue
            Case "F"
                Return ArgumentValueType.FunctionBased
            Case "D"
                Return ArgumentValueType.Dynamic
            Case "S"
                Return ArgumentValueType.StaticType
            Case Else
                Return ArgumentValueType.Undefined
        End Select
    End Function

    ''' <summary>
    ''' This function is neither an extension method nor an enum conversion. It turns a nullable
    ''' Decimal into text for use in queries or in memory.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertToString")>
    Public Function ConvertToString(aValue As Decimal?) As String
        ' For Nothing, String.Format writes an empty string. Decimal keeps its scale, so 1.50D
        ' becomes "1.50". The current culture supplies the decimal separator, so 2.5D may come out
        ' as "2,5".
        Return String.Format("{0}", aValue)
    End Function

    <DbFunction("RnD.Model", "ConvertValueListType")>
    <Extension>
    Public Function ConvertValueListType(ByVal aValue As String) As ValueListType
        ' These single letters reach the same List and Sql meanings that the LookUpPtr converters
        ' reach from full identifiers. "E" adds ExistingValues, which has no counterpart there.
        Select Case aValue
            Case "F"
                Return ValueListType.List
            Case "Q"
                Return ValueListType.Sql
            Case "E"
                Return ValueListType.ExistingValues
            Case Else
                Return ValueListType.Undefined
        End Select
    End Function

    <DbFunction("RnD.Model", "ConvertValidationType")>
    <Extension>
    Public Function ConvertValidationType(ByVal aValue As String) As ValidationType
        ' Only the single characters "<" and ">" are recognized. Compound operators such as "<="
        ' or a padded " <" return ValidationType.Undefined.
        Select Case aValue
            Case "<"
                Return ValidationType.Less
            Case ">"
                Return ValidationType.Greater
            Case Else
                Return ValidationType.Undefined
        End Select
    End Function
#End Region

End Module
End Namespace
