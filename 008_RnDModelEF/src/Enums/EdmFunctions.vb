Imports System.Data.Entity
Imports RnD.Common.Enums

Namespace Enums
''' <summary>
''' Converts the short codes stored in database columns into the enums from RnD.Common.Enums. Each
''' function is its own table, and the same code can mean different things in different functions.
''' For example, "pr" is PricingEngine for input types, ProjectRevision for save types and
''' ProfileProfile for object types. No function throws on an unknown code; each one returns a
''' fallback member instead, usually Undefined or Null.
''' </summary>
Public Class EdmFunctions

#Region "Conversions"

    ''' <summary>
    ''' Because of DbFunction, a call inside a LINQ to Entities query is not run here. It is
    ''' translated to the function with this namespace and name, so that function has to give the
    ''' same mapping as this body. This body only runs for calls made in memory. Changing a code
    ''' here without changing it there makes query results and in-memory results disagree.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertInputType")>
    Public Shared Function ConvertInputType(ByVal aValue As String) As InputType
        ' Select Case takes the first matching Case, so every code in a table has to be unique, or
        ' the later branch can never be reached. Nothing and the empty string match no code here
        ' and give Undefined.
        Select Case aValue
            Case "kb"
                Return InputType.Knowbase
            Case "dr"
                Return InputType.DesignRule
            Case "mt"
                Return InputType.MultiTable
            Case "pr"
                Return InputType.PricingEngine
            Case "eq"
                Return InputType.EquationEngine
            Case "me"
                Return InputType.MacroEngine
            Case Else
                Return InputType.Undefined
        End Select
    End Function

    ''' <summary>
    ''' The audit-trail codes have four letters ("ppau", "prau", "mtau") and the rest have two. The
    ''' match is on the whole string, so "pr" and "prau" never collide.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertSaveType")>
    Public Shared Function ConvertSaveType(ByVal aValue As String) As SaveType
        Select Case aValue
            Case "ppau"
                Return SaveType.ParameterAuditTrail
            Case "prau"
                Return SaveType.ProjectAuditTrail
            Case "mtau"
                Return SaveType.MultiTableAuditTrail
            Case "pr"
                Return SaveType.ProjectRevision
            Case "eq"
                Return SaveType.Equation
            Case "me"
                Return SaveType.MacroEngine
            Case "mt"
                Return SaveType.MultiTable
            Case "rd"
                Return SaveType.RunData

            Case Else
                Return SaveType.Undefined
        End Select
    End Function

    ''' <summary>
    ''' The value is compared without trimming, so a padded code such as "F " gives Undefined. Only
    ''' ConvertDisplayType trims its input.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertCalculationMethod")>
    Public Shared Function ConvertCalculationMethod(ByVal aValue As String) As CalculationMethod
        Select Case aValue
            Case "F"
                Return CalculationMethod.Fomular
            Case "L"
                Return CalculationMethod.Lookup
            Case "H"
                Return CalculationMethod.Hybrid
            Case "A"
                Return CalculationMethod.Algorithm
            Case "C"
                Return CalculationMethod.Copy
            Case "N"
                Return CalculationMethod.Manual
            Case Else
                Return CalculationMethod.Undefined
        End Select
    End Function

    ''' <summary>
    ''' Queries bind to the name in the attribute, "ConvertDataTp", not to the method name. Renaming
    ''' the method leaves translated queries unaffected; renaming the attribute does not.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertDataTp")>
    Public Shared Function ConvertDataType(ByVal aValue As String) As DataType
        Select Case aValue
            Case "A"
                Return DataType.Alphanumeric
            Case "D"
                Return DataType.DateTime
            Case "M"
                Return DataType.MetricDecimal
            Case "I"
                Return DataType.MetricInteger
            Case "F"
                Return DataType.FloatingPoint
            Case "P"
                Return DataType.Picklist
            Case "T"
                Return DataType.Text
            Case "B"
                Return DataType.BinaryLargeOBject
            Case "W"
                Return DataType.Whole
            Case "R"
                Return DataType.References
            Case "U"
                Return DataType.Automatically
            Case Else
                Return DataType.Undefined
        End Select
    End Function

    ''' <summary>
    ''' Only three codes are recognised. "A", "F" and "S" mean different things here than in the
    ''' other tables that use the same letters.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertDefaultValueType")>
    Public Shared Function ConvertDefaultValueType(ByVal aValue As String) As DefaultValueType
        Select Case aValue
            Case "A"
                Return DefaultValueType.Active
            Case "F"
                Return DefaultValueType.Follow
            Case "S"
                Return DefaultValueType.Standard
            Case Else
                Return DefaultValueType.Undefined
        End Select
    End Function

    ''' <summary>
    ''' The input is trimmed before matching, so " A " gives Alphanumeric. Any input that matches no
    ''' code after trimming, including Nothing, gives Undefined. Letters and the symbols @ % # * + -
    ''' _ are all codes, so a new code must not reuse any of them.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertDisplayType")>
    Public Shared Function ConvertDisplayType(ByVal aValue As String) As DisplayType
        Select Case Trim(aValue)
            Case "@"
                Return DisplayType.NoDisplay
            Case "A"
                Return DisplayType.Alphanumeric
            Case "B"
                Return DisplayType.AlphaBlank
            Case "C"
                Return DisplayType.AlphaCurrency
            Case "D"
                Return DisplayType.AlphaDate
            Case "E"
                Return DisplayType.AlphaTime
            Case "F"
                Return DisplayType.Float
            Case "G"
                Return DisplayType.PositiveFloat
            Case "H"
                Return DisplayType.PositiveNumber
            Case "I"
                Return DisplayType.Int
            Case "J"
                Return DisplayType.PositiveInt
            Case "K"
                Return DisplayType.Number
            Case "L"
                Return DisplayType.List
            Case "M"
                Return DisplayType.Memo
            Case "N"
                Return DisplayType.Popup
            Case "O"
                Return DisplayType.ProgramSDF
            Case "P"
                Return DisplayType.MType2
            Case "Q"
                Return DisplayType.MType3
            Case "R"
                Return DisplayType.AlphaLikeNumeric
            Case "S"
                Return DisplayType.SDF
            Case "T"
                Return DisplayType.TypeIn
            Case "U"
                Return DisplayType.Combo
            Case "V"
                Return DisplayType.MType1
            Case "W"
                Return DisplayType.LimitedChoice
            Case "X"
                Return DisplayType.AlphanumericChoice
            Case "Y"
                Return DisplayType.NumericChoice
            Case "Z"
                Return DisplayType.CheckboxMemo
            Case "%"
                Return DisplayType.AlphaPercentage
            Case "#"
                Return DisplayType.NumericForAlpha
            Case "*"
                Return DisplayType.AlphaForNumeric
            Case "+"
                Return DisplayType.Positive
            Case "-"
                Return DisplayType.Negative
            Case "_"
                Return DisplayType.AlphaNumericLikeCurrency
            Case Else
                Return DisplayType.Undefined
        End Select
    End Function

    ''' <summary>
    ''' Uses the same code set as ConvertDelayUnit. The order of the cases differs, which has no
    ''' effect because each code appears once. The two tables are separate functions, so a code
    ''' added to one is not recognised by the other.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertFrequencyUnit")>
    Public Shared Function ConvertFrequencyUnit(ByVal aValue As String) As FrequencyUnit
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
            Case "MF"
                Return FrequencyUnit.MonthsFromToday
            Case "YY"
                Return FrequencyUnit.Years
            Case "YF"
                Return FrequencyUnit.YearsFromToday
            Case Else
                Return FrequencyUnit.Undefined
        End Select
    End Function

    <DbFunction("RnD.Model", "ConvertFrequencyType")>
    Public Shared Function ConvertFrequencyType(ByVal aValue As String) As FrequencyType
        Select Case aValue
            Case "A"
                Return FrequencyType.Actual
            Case "O"
                Return FrequencyType.Odometer
            Case "N"
                Return FrequencyType.Number
            Case "T"
                Return FrequencyType.Time
            Case "S"
                Return FrequencyType.Sync
            Case "C"
                Return FrequencyType.Copy
            Case Else
                Return FrequencyType.Undefined
        End Select
    End Function

    <DbFunction("RnD.Model", "ConvertDelayUnit")>
    Public Shared Function ConvertDelayUnit(ByVal aValue As String) As DelayUnit
        Select Case aValue
            Case "MI"
                Return DelayUnit.Minutes
            Case "HH"
                Return DelayUnit.Hours
            Case "DD"
                Return DelayUnit.Days
            Case "MM"
                Return DelayUnit.Months
            Case "MF"
                Return DelayUnit.MonthsFromToday
            Case "YY"
                Return DelayUnit.Years
            Case "YF"
                Return DelayUnit.YearsFromToday
            Case "WW"
                Return DelayUnit.Weeks
            Case Else
                Return DelayUnit.Undefined
        End Select
    End Function

    ''' <summary>
    ''' "2" is the stored code for Undefined. Null is returned for everything else, including
    ''' Nothing, empty and unknown codes. Undefined therefore means the column held "2", and Null
    ''' means it held no recognised code.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertThreeState")>
    Public Shared Function ConvertThreeState(ByVal aValue As String) As ThreeState
        Select Case aValue
            Case "0"
                Return ThreeState.No
            Case "1"
                Return ThreeState.Yes
            Case "2"
                Return ThreeState.Undefined
            Case Else
                Return ThreeState.Null
        End Select
    End Function

    ''' <summary>
    ''' Follows the same pattern as ConvertThreeState, with "#" as the explicit Undefined code and
    ''' Null for anything unrecognised.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertAllowModify")>
    Public Shared Function ConvertAllowModify(ByVal aValue As String) As AllowModify
        Select Case aValue
            Case "1"
                Return AllowModify.Yes
            Case "0"
                Return AllowModify.No
            Case "#"
                Return AllowModify.Undefined
            Case Else
                Return AllowModify.Null
        End Select
    End Function

    ''' <summary>
    ''' Unrecognised, empty or Nothing input gives Null; this table has no Undefined result.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertAccessRight")>
    Public Shared Function ConvertAccessRight(ByVal aValue As String) As AccessRight
        Select Case aValue
            Case "W"
                Return AccessRight.Write
            Case "R"
                Return AccessRight.Read
            Case "N"
                Return AccessRight.No
            Case Else
                Return AccessRight.Null
        End Select
    End Function
    ''' <summary>
    ''' Reverses ConvertAccessRight for Write, Read and No. Null and any other member give "", which
    ''' ConvertAccessRight turns back into Null, so a round trip keeps all four values.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertAccessRight")>
    Public Shared Function ConvertAccessRightToString(ByVal aValue As AccessRight) As String
        Select Case aValue
            Case AccessRight.Write
                Return "W"
            Case AccessRight.Read
                Return "R"
            Case AccessRight.No
                Return "N"
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Works like ConvertThreeState without the "2" code: anything other than "1" or "0" gives
    ''' Null.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertNullableBool")>
    Public Shared Function ConvertNullableBool(ByVal aValue As String) As NullableBool
        Select Case aValue
            Case "1"
                Return NullableBool.Yes
            Case "0"
                Return NullableBool.No
            Case Else
                Return NullableBool.Null
        End Select
    End Function
    <DbFunction("RnD.Model", "ConvertAlignment")>
    Public Shared Function ConvertAlignment(ByVal aValue As String) As Alignment
        Select Case aValue
            Case "L"
                Return Alignment.Left
            Case "R"
                Return Alignment.Right
            Case "C"
                Return Alignment.Center
            Case Else
                Return Alignment.Null
        End Select
    End Function

    ''' <summary>
    ''' The letters are stored codes, not initials: "I" is Row, "L" is Column, "D" is Table and "T"
    ''' is List. A code therefore cannot be inferred from the member name.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertCellType")>
    Public Shared Function ConvertCellType(ByVal aValue As String) As CellType
        Select Case aValue
            Case "F"
                Return CellType.Field
            Case "S"
                Return CellType.Singleton
            Case "I"
                Return CellType.Row
            Case "L"
                Return CellType.Column
            Case "D"
                Return CellType.Table
            Case "C"
                Return CellType.Constant
            Case "T"
                Return CellType.List
            Case "B"
                Return CellType.Block
            Case "A"
                Return CellType.MultiSelect
            Case "K"
                Return CellType.Picklist
            Case "P"
                Return CellType.Popup
            Case "R"
                Return CellType.SinglePage
            Case "M"
                Return CellType.Memo
            Case "G"
                Return CellType.MultiPage
            Case "Y"
                Return CellType.Rename
            Case "Z"
                Return CellType.Variable
            Case "U"
                Return CellType.Unit
            Case "E"
                Return CellType.Sdf
            Case "V"
                Return CellType.CheckboxMemo
            Case Else
                Return CellType.Undefined
        End Select
    End Function

    ''' <summary>
    ''' Codes run from two to eight characters, and many share a prefix ("pt", "ptip", "ptcellip").
    ''' Matching is on the whole string, so each longer code is its own type and not a variant of
    ''' the shorter one.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertObjectType")>
    Public Shared Function ConvertObjectType(ByVal aValue As String) As ObjectType
        ' The fallback Undefined also covers codes written with surrounding spaces, since this
        ' table does not trim.
        Select Case aValue
            Case "au"
                Return ObjectType.AuditTrail
            Case "dc"
                Return ObjectType.DynamicChoice
            Case "ic"
                Return ObjectType.InputCommon
            Case "ii"
                Return ObjectType.InputIndividual
            Case "ie"
                Return ObjectType.InputEquation
            Case "ip"
                Return ObjectType.InputPricing
            Case "lc"
                Return ObjectType.LanguageConstant
            Case "lctype"
                Return ObjectType.LanguageConstantType
            Case "me"
                Return ObjectType.Macro
            Case "pa"
                Return ObjectType.Parameter
            Case "pr"
                Return ObjectType.ProfileProfile
            Case "pg"
                Return ObjectType.ProfileGroup
            Case "pp"
                Return ObjectType.ProfileParameter
            Case "rq"
                Return ObjectType.Request
            Case "rqic"
                Return ObjectType.RequestInputCommon
            Case "rqii"
                Return ObjectType.RequestInputIndividual
            Case "rt"
                Return ObjectType.RndTable
            Case "rtcl"
                Return ObjectType.RndTableCell
            Case "sc"
                Return ObjectType.Spec
            Case "st"
                Return ObjectType.Structure
            Case "tk"
                Return ObjectType.Task
            Case "uc"
                Return ObjectType.UserClasses
            Case "up"
                Return ObjectType.UserProfile
            Case "sd"
                Return ObjectType.SpecDetail
            Case "pppr"
                Return ObjectType.PerformedParametersProject
            Case "prmt"
                Return ObjectType.ProjectMultiTableUsage
            Case "mt"
                Return ObjectType.MultiTable
            Case "ws"
                Return ObjectType.Worksheet
            Case "wt"
                Return ObjectType.WorksheetTemplate
            Case "wp"
                Return ObjectType.WorksheetProjectTemplate
            Case "pt"
                Return ObjectType.FieldDefinition
            Case "cn"
                Return ObjectType.Country
            Case "cs"
                Return ObjectType.ChainSpecification
            Case "lo"
                Return ObjectType.Location
            Case "lotp"
                Return ObjectType.LocationType
            Case "sptp"
                Return ObjectType.SpecificationType
            Case "ptip"
                Return ObjectType.MetaTableInputParameter
            Case "ptcs"
                Return ObjectType.MetaTableCellSpec
            Case "pttp"
                Return ObjectType.MetaTableType
            Case "ptcellip"
                Return ObjectType.MetaTableCellInputParameter
            Case "ptcellpp"
                Return ObjectType.MetaTableCellProcessingParameter
            Case "ptcellst"
                Return ObjectType.MetaTableCellStructure
            Case "sdcellsc"
                Return ObjectType.SpecDetailCellScale
            Case "us"
                Return ObjectType.Unit
            Case "wsic"
                Return ObjectType.WorksheetInputCommon
            Case "wsii"
                Return ObjectType.WorksheetInputIndividual
            Case "cy"
                Return ObjectType.Currency
            Case "ch"
                Return ObjectType.SpecificationCharacteristic
            Case "rqau"
                Return ObjectType.RequestAuditTrail
            Case "eq"
                Return ObjectType.EquationEngine
            Case "eqtp"
                Return ObjectType.EquationEngineType
            Case "sp"
                Return ObjectType.SplitProject
            Case "fr"
                Return ObjectType.Formulation
            Case "spii"
                Return ObjectType.SplitProjectInputIndividual
            Case "en"
                Return ObjectType.Engine
            Case "ly"
                Return ObjectType.Layout
            Case "cp"
                Return ObjectType.ComputationProfile
            Case "spcp"
                Return ObjectType.SplitProjectCP
            Case "fmcp"
                Return ObjectType.FormulationCP
            Case "fmrcp"
                Return ObjectType.FormulationRunCP
            Case "fmmatau"
                Return ObjectType.MaterialAuditTraiul
            Case "fmmatpa"
                Return ObjectType.MaterialPreperationAction
            Case "fmmatpc"
                Return ObjectType.MaterialPriceContract
            Case "fmmatcpa"
                Return ObjectType.MaterialConsolidatedPreperationAction
            Case "fmfav"
                Return ObjectType.FormulationFavorite
            Case "fmlyd"
                Return ObjectType.FormulationLoadYieldData
            Case "al"
                Return ObjectType.Models
            Case "sy"
                Return ObjectType.Recipes
            Case "is"
                Return ObjectType.LayoutIngredientSelection
            Case "re"
                Return ObjectType.Requirements
            Case "fmmat"
                Return ObjectType.FormulationMaterial
            Case "enic"
                Return ObjectType.EngineInputCommon
            Case "enii"
                Return ObjectType.EngineInputIndividual
            Case "co"
                Return ObjectType.CostuctureMaterial
            Case "wf"
                Return ObjectType.WorkFlow
            Case "wfic"
                Return ObjectType.WorkFlowInputCommon
            Case "wfii"
                Return ObjectType.WorkFlowInputIndividual
            Case "wftp"
                Return ObjectType.WorkFlowTemplate
            Case "wsdt"
                Return ObjectType.WorksheetDetail
            Case "coimg"
                Return ObjectType.CostuctureMaterialImage
            Case "ss"
                Return ObjectType.SustainabilityScore
            Case "lctr"
                Return ObjectType.Lctr
            Case "gr"
                Return ObjectType.Gr
            Case "fn"
                Return ObjectType.Finance
            Case "pl"
                Return ObjectType.Plant
            Case "plic"
                Return ObjectType.PlantInputCommon
            Case "plii"
                Return ObjectType.PlantInputIndividual
            Case "plt"
                Return ObjectType.PlantType
            Case "plau"
                Return ObjectType.PlantAuditTrail
            Case "unit"
                Return ObjectType.UnitProfileGroup
            Case "pcau"
                Return ObjectType.ProfileChangeAuditTrail
            Case Else
                Return ObjectType.Undefined
        End Select
    End Function


    ''' <summary>
    ''' Codes are whole layout names rather than short letters, and they are compared without
    ''' trimming. A stored value must match one of these strings exactly, or it gives Undefined.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertLayoutType")>
    Public Shared Function ConvertLayoutType(ByVal aValue As String) As LayoutType
        Select Case aValue
            Case "bomitemlist"
                Return LayoutType.BomitemList
            Case "bomheader"
                Return LayoutType.BomHeader
            Case "chlist"
                Return LayoutType.Chlist
            Case "dclist"
                Return LayoutType.Dclist
            Case "dclistview"
                Return LayoutType.DcListView
            Case "eqlist"
                Return LayoutType.Eqlist
            Case "eqintlist"
                Return LayoutType.EqIntList
            Case "framelist"
                Return LayoutType.Framelist
            Case "melist"
                Return LayoutType.Melist
            Case "materiallist"
                Return LayoutType.MaterialList
            Case "palist"
                Return LayoutType.Palist
            Case "pglist"
                Return LayoutType.PgList
            Case "rnd_rq_header"
                Return LayoutType.RndRqHeader
            Case "rnd_sc_header"
                Return LayoutType.RndScHeader
            Case "rqcreate"
                Return LayoutType.RqCreate
            Case "rqlist"
                Return LayoutType.RqList
            Case "sccreate"
                Return LayoutType.ScCreate
            Case "sclist"
                Return LayoutType.ScList
            Case "scpaspec"
                Return LayoutType.ScPaSpec
            Case "sdcreate"
                Return LayoutType.SdCreate
            Case "speclist"
                Return LayoutType.SpecList
            Case "specpplist"
                Return LayoutType.SpecPpList
            Case "wscreate"
                Return LayoutType.WsCreate
            Case "wsdetails"
                Return LayoutType.WsDetails
            Case "wslist"
                Return LayoutType.WsList
            Case "iplist"
                Return LayoutType.Iplist
            Case "pareanalysis"
                Return LayoutType.ParaEAnalysis
            Case "mereanalysis"
                Return LayoutType.MereAnalysis
            Case "rqlistpaau"
                Return LayoutType.RqListPaAu
            Case "Enquirylist"
                Return LayoutType.EnquiryList
            Case "complist"
                Return LayoutType.CompList
            Case "fmcreate"
                Return LayoutType.FMCreate
            Case "fmlist"
                Return LayoutType.FMList
            Case "fmnode"
                Return LayoutType.FmNode
            Case "component"
                Return LayoutType.Component
            Case "chStatisticsHeader"
                Return LayoutType.ChStatisticsHeader
            Case "aulist"
                Return LayoutType.AuList
            Case "schlist"
                Return LayoutType.schList
            Case "schtlist"
                Return LayoutType.Schtlist
            Case "pclist"
                Return LayoutType.PcList
            Case "atplist"
                Return LayoutType.AtpList
            Case "wflist"
                Return LayoutType.WFList
            Case "plwell"
                Return LayoutType.PlWell
            Case "pllist"
                Return LayoutType.PlList
            Case "plcreate"
                Return LayoutType.PlCreate
            Case "pamelist"
                Return LayoutType.PameList
            Case Else
                Return LayoutType.Undefined
        End Select
    End Function

    <DbFunction("RnD.Model", "ConvertLookUpPtrIE")>
    Public Shared Function ConvertLookUpPtrIE(ByVal aValue As String) As LookUpPtrIE
        Select Case aValue
            Case "RndtIeList"
                Return LookUpPtrIE.RndtIeList
            Case "RndtIeSql"
                Return LookUpPtrIE.RndtIeSql
            Case "RndtIeSpin"
                Return LookUpPtrIE.RndtIeSpin
            Case Else
                Return LookUpPtrIE.Undefined
        End Select
    End Function

    <DbFunction("RnD.Model", "ConvertLookUpPtrMTCell")>
    Public Shared Function ConvertLookUpPtrMTCELL(ByVal aValue As String) As LookUpPtrMTCELL
        Select Case aValue
            Case "RndvMtcelllist"
                Return LookUpPtrMTCELL.RndvMtcellList
            Case "RndvMtcellsql"
                Return LookUpPtrMTCELL.RndvMtcellSql
            Case "RndvMtcellspin"
                Return LookUpPtrMTCELL.RndvMtcellspin
            Case Else
                Return LookUpPtrMTCELL.Undefined
        End Select
    End Function

    <DbFunction("RnD.Model", "ConvertArgumentValueType")>
    Public Shared Function ConvertArgumentValueType(ByVal aValue As String) As ArgumentValueType
        Select Case aValue
            Case "F"
                Return ArgumentValueType.Fixed
            Case "D"
                Return ArgumentValueType.Dynamic
            Case "S"
                Return ArgumentValueType.Static
            Case Else
                Return ArgumentValueType.Undefined
        End Select
    End Function

    ''' <summary>
    ''' This is not a code table; it formats a nullable decimal so that queries can compare it as
    ''' text. Nothing gives "" because a null Decimal? boxes to Nothing, and "{0}" renders that as
    ''' an empty string.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertToString")>
    Public Shared Function ConvertToString(aValue As Decimal?) As String
        ' No format provider is passed, so the current culture applies, and the decimal keeps its
        ' scale. For example, 1.50D gives "1.50", or "1,50" under a culture that uses a decimal
        ' comma.
        Return String.Format("{0}", aValue)
    End Function

    <DbFunction("RnD.Model", "ConvertValueListType")>
    Public Shared Function ConvertValueListType(ByVal aValue As String) As ValueListType
        Select Case aValue
            Case "F"
                Return ValueListType.Fixed
            Case "Q"
                Return ValueListType.Equation
            Case "E"
                Return ValueListType.Macro
            Case Else
                Return ValueListType.Undefined
        End Select
    End Function

    ''' <summary>
    ''' This table has no Undefined result. Anything other than "&lt;" or "&gt;", including Nothing,
    ''' empty and unknown codes, gives Equal, so a missing code reads as an equality check.
    ''' </summary>
    <DbFunction("RnD.Model", "ConvertValidationType")>
    Public Shared Function ConvertValidationType(ByVal aValue As String) As ValidationType
        Select Case aValue
            Case "<"
                Return ValidationType.Less
            Case ">"
                Return ValidationType.Greater
            Case Else
                Return ValidationType.Equal
        End Select
    End Function
#End Region

End Class
End Namespace
