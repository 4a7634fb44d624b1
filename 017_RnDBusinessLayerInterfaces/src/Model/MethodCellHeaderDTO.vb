Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.BusinessLayer.Interfaces.Unilink
Imports YAXLib

Namespace Model
    ''' <summary>
    ''' Header DTO for method cell
    ''' </summary>
    <HasUpshotModel("Validation.MethodCell"), YAXSerializeAs("MethodCell")>
    Public Class MethodCellHeaderDTO : Inherits BaseDTO : Implements IHasSample, IHasValues, IHasPosition, IHasComment
#Region "keys"

        ''' <summary>
        ''' Required on a nullable key means validation fails while the key is Nothing. The id keys
        ''' marked IgnoreCompare are left out of object comparison.
        ''' </summary>
        <IgnoreCompare>
        <Required>
        <MaxRangeDecimal(12)>
        Public Property SampleId() As Decimal? Implements IHasSample.SampleId

        <IgnoreCompare>
        <Required>
        <MaxRangeDecimal(12)>
        Public Property ParameterGroup() As Decimal?

        ''' <summary>
        ''' The node keys carry no IgnoreCompare, so they stay in comparison. A comparison that
        ''' honours the attribute therefore tells cells apart by node, not by id.
        ''' </summary>
        <Required>
        <MaxRangeDecimal(9)>
        Public Property ParameterGroupNode() As Decimal?

        <IgnoreCompare>
        <Required>
        <MaxRangeDecimal(12)>
        Public Property Parameter() As Decimal?

        <Required>
        <MaxRangeDecimal(9)>
        Public Property ParameterNode() As Decimal?

        <IgnoreCompare>
        <Required>
        <MaxRangeDecimal(12)>
        Public Property Method() As Decimal?

        <Required>
        <MaxRangeDecimal(9)>
        Public Property MethodNode() As Decimal?

        <MaxLength(20)>
        Public Property Cell As String 'ID of the cell

        <MaxLength(20)>
        Public Property ColumnGroup As String

        <MaxLength(50)>
        Public Property RadioButtonGroup As String
#End Region

        ''' <summary>
        ''' CellId is Required and ignored in comparison, just like the other id keys.
        ''' </summary>
        <IgnoreCompare>
        <Required>
        <MaxRangeDecimal(12)>
        Public Property CellId() As Decimal?

        ''' <summary>
        ''' Unlike the other node keys, CellNode is not Required. Nothing passes validation here,
        ''' and GetIdentifier then prints an empty Node.
        ''' </summary>
        <MaxRangeDecimal(9)>
        Public Property CellNode() As Decimal?

        Public Property TabIndexNumber() As Decimal?

        <Required>
        <MaxRangeDecimal(3)>
        Public Property Reanalysis() As Decimal?

        <MaxLength(40)>
        Public Property DisplayTitle() As String

        Public Property ValueF As Double? Implements IHasValues.ValueF
        ''' <summary>
        ''' The string value may hold up to 2000 characters, while the numeric value has no length
        ''' rule.
        ''' </summary>
        <MaxLength(2000)>
        Public Property ValueS() As String Implements IHasValues.ValueS
        Public Property Value_R() As Double?

        Public Property CellType As CellType

        Public Property PositionX As Decimal Implements IHasPosition.PositionX
        Public Property PositionY As Decimal Implements IHasPosition.PositionY
        ''' <summary>
        ''' MaxLength(1) rejects any value longer than one character. The same one-character limit
        ''' applies to CalculationType, MultiSelected and CreateNew.
        ''' </summary>
        <MaxLength(1)>
        Public Property Align As String

        ''' <summary>
        ''' YAXLib leaves this out of the XML, so a deserialized instance holds 0 here until it is
        ''' set again.
        ''' </summary>
        <YAXDontSerialize>
        <Required>
        <MaxRangeDecimal(4)>
        Public Property WinSizeX() As Decimal

        <YAXDontSerialize>
        <Required>
        <MaxRangeDecimal(4)>
        Public Property WinSizeY() As Decimal

        Public Property IsProtected As ThreeState
        Public Property IsMandatory() As ThreeState
        Public Property IsHidden() As ThreeState
        Public Property InputType() As InputType
        Public Property SaveType() As SaveType
        Public Property Unit As String Implements IHasValues.Unit
        Public Property Format As String Implements IHasValues.Format

        <MaxRangeDecimal(12)>
        Public Property Equipment() As Decimal?
        <MaxRangeDecimal(12, 4)>
        Public Property EquipmentVersion() As Decimal?
        <MaxRangeDecimal(12)>
        Public Property Component() As Decimal?
        <MaxRangeDecimal(12)>
        Public Property Dilution() As Decimal?

        <MaxLength(1)>
        Public Property CalculationType() As String
        <MaxLength(2000)>
        Public Property CalculationFormula() As String

        ''' <summary>
        ''' Like the window size, MaxX and MaxY are not written by YAXLib and read back as 0.
        ''' </summary>
        <YAXDontSerialize>
        <Required>
        <MaxRangeDecimal(3)>
        Public Property MaxX() As Decimal
        <YAXDontSerialize>
        <Required>
        <MaxRangeDecimal(3)>
        Public Property MaxY() As Decimal
        <MaxLength(1)>
        Public Property MultiSelected() As String
        ''' <summary>
        ''' IsOutput and IsInput are not serialized, so both read back as False after an XML round
        ''' trip.
        ''' </summary>
        <YAXDontSerialize>
        Public Property IsOutput As Boolean
        <YAXDontSerialize>
        Public Property IsInput As Boolean
        Public Property ValueList As ValueList(Of ValueListBaseDTO)
        <MaxRangeDecimal(12, 4)>
        Public Property Version() As Decimal?
        Public Property Sequence() As Decimal?

        Public Property SpinInformation() As SpinSpecificInformationDTO
        Public Property InputIdentifier() As InputOutputIdentifierDTO
        Public Property OutputIdentifier() As InputOutputIdentifierDTO

        <UnilinkCustomObjectMapper>
        Public Property SpreadSheet As Model.SpreadSheet.SpreadSheetDTO

        Public Property LookUpPtr As LookUpPtrMTCELL

        ''using for validation
        Public Property SqlValue As String

        'Cell linkages
        ''' <summary>
        ''' Input PP for UI 
        ''' </summary>
        Public Property InputPP() As Decimal?

        ''' <summary>
        ''' Input PP Version for UI 
        ''' </summary>
        Public Property InputPPVersion() As Decimal?

        ''' <summary>
        ''' Input PR for UI 
        ''' </summary>
        Public Property InputPR() As Decimal?

        ''' <summary>
        ''' Input PR Version for UI 
        ''' </summary>
        Public Property InputPRVersion() As Decimal?

        ''' <summary>
        ''' Input MT CELL for UI 
        ''' </summary>
        Public Property InputMT() As Decimal?

        ''' <summary>
        ''' Input MT Version for UI 
        ''' </summary>
        Public Property InputMTVersion() As Decimal?

        ''' <summary>
        ''' Input Source
        ''' </summary>
        Public Property InputSource() As String

        ''' <summary>
        ''' Save PP for UI 
        ''' </summary>
        Public Property SavePP() As Decimal?

        ''' <summary>
        ''' Save PP Version for UI 
        ''' </summary>
        Public Property SavePPVersion() As Decimal?

        ''' <summary>
        ''' Save PR for UI 
        ''' </summary>
        Public Property SavePR() As Decimal?

        ''' <summary>
        ''' Save PR Version for UI 
        ''' </summary>
        Public Property SavePRVersion() As Decimal?

        ''' <summary>
        ''' Save MT CELL for UI 
        ''' </summary>
        Public Property SaveMT() As Decimal?

        ''' <summary>
        ''' Save MT Version for UI 
        ''' </summary>
        Public Property SaveMTVersion() As Decimal?

        ''' <summary>
        ''' Save ID
        ''' </summary>
        Public Property SaveID() As String

        <MaxLength(1)>
        Public Property CreateNew() As String

        'Validation/Mandatory functionality
        ''' <summary>
        ''' Function configured for this cell, used for dynamic user-defined validations
        ''' </summary>
        Public Property ValidationFunction() As String

        ''' <summary>
        ''' Function configured for this cell, used for dynamic user-defined post-actions
        ''' </summary>
        Public Property PostActionFunction() As String

        ''' <summary>
        ''' Checks if value die changed in this cell, requires a comment?
        ''' </summary>
        Public Property CommentRequired() As NullableBool

        ''' <summary>
        ''' Comment entered by the user when changing data in an existing cell
        ''' </summary>
        Public Property Comment() As String Implements IHasComment.Comment

        ''' <summary>
        ''' When the validation fails and the user needs to continue of ok with it
        ''' </summary>
        <YAXDontSerialize>
        Public Property ValidationIsOverruled() As Boolean = False

        Public Property DocumentHeaders As List(Of DocumentHeaderDTO)
        Public Property LayoutId() As Decimal?

        Public Property LayoutDetails As IEnumerable(Of LayoutDetailDTO)


        Public Overrides Function GetIdentifier() As String
            ' Keys that are Nothing print as empty text. For example, SampleId 5, ParameterGroup
            ' 1, ParameterGroupNode 2, Parameter 3, ParameterNode 4, Method 6, MethodNode 7, Cell
            ' "A1" and CellNode Nothing give "SC:5 PG: 1 PGNode: 2 PR: 3  PRNode: 4 MT: 6 MTNode:
            ' 7 Cell: A1 Node: .". The double space before PRNode and the closing period come from
            ' the format string itself.
            Return String.Format("SC:{0} PG: {1} PGNode: {2} PR: {3}  PRNode: {4} MT: {5} MTNode: {6} Cell: {7} Node: {8}.", _
                                 SampleId, ParameterGroup, ParameterGroupNode, Parameter, ParameterNode, Method, MethodNode, Cell, CellNode)
        End Function
    End Class

End Namespace
