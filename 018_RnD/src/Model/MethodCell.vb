' Wraps one method cell header record and exposes its identifiers, input and output mappings,
' layout and behaviour settings and stored values to the rule layer through IMethodCell. Every
' property reads from or writes to InternalDTO. Most setters compare the new value with the
' current one first, so listeners hear only real changes; a few also report through ValueChanged
' under the fixed keys declared below. Values enter through SaveValue, which either runs
' measurement-range handling or formats the raw value before handing over to the base class.
' CommitChanges persists the cell, and the translation methods rename localized property keys
' between entity-side and customization-side names in both directions.
Imports System.Globalization
Imports RnD.API
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Common.Utilities
Imports RnD.Utilities
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.FormulaEvaluator.NCalc
Imports RnD.Model.EF
Imports RnD.Model.OrderERPKey


Namespace Model

''' <summary>Method cell class.</summary>
Public Class MethodCell

    Inherits CustomizationObjectWithValues(Of BusinessLayer.Interfaces.Model.MethodCellHeaderDTO, RndvScMeCell)
    Implements IMethodCell

    ''' <summary>
    ''' Keys passed to ValueChanged by the IsProtected, IsHidden, ValueList and SpreadSheet setters
    ''' and by OnValueChanged for grid cells. Renaming one changes the key that is reported for that
    ''' property.
    ''' </summary>
    Private Shared ReadOnly mProtected_STR As String = "IsProtected"
    Private Shared ReadOnly mHidden_STR As String = "IsHidden"
    Private Shared ReadOnly mValueList_STR As String = "ValueList"
    Private Shared ReadOnly mValueS_STR As String = "Value_S"
    Private Shared ReadOnly mValueF_STR As String = "Value_F"
    Private Shared ReadOnly mSpreadSheet_STR As String = "SpreadSheet"

    ''' <summary>
    ''' The header record and API go to the base class. Every property below works on InternalDTO,
    ''' and API is used both to wrap the spreadsheet and to look up the sample's copy of this cell
    ''' in SaveValue.
    ''' </summary>
    Public Sub New(ByVal aMethodCellHeaderDTO As BusinessLayer.Interfaces.Model.MethodCellHeaderDTO, aApi As IAPI)
        MyBase.New(aMethodCellHeaderDTO, aApi)
    End Sub

#Region " Properties for working with rules "

#Region "      Identifiers      "

    ''' <summary>
    ''' The identifier properties are read-only pass-throughs. Sample reads SampleId and Cell reads
    ''' CellId, and SaveValue matches on these together with the node values to find this cell
    ''' inside the sample tree.
    ''' </summary>
    Public ReadOnly Property [Sample] As Decimal? Implements IMethodCell.Sample
        Get
            Return InternalDTO.SampleId
        End Get
    End Property

    Public ReadOnly Property ParameterGroup As Decimal? Implements IMethodCell.ParameterGroup
        Get
            Return InternalDTO.ParameterGroup
        End Get
    End Property

    Public ReadOnly Property ParameterGroupNode As Decimal? Implements IMethodCell.ParameterGroupNode
        Get
            Return InternalDTO.ParameterGroupNode
        End Get
    End Property

    Public ReadOnly Property Parameter As Decimal? Implements IMethodCell.Parameter
        Get
            Return InternalDTO.Parameter
        End Get
    End Property

    Public ReadOnly Property ParameterNode As Decimal? Implements IMethodCell.ParameterNode
        Get
            Return InternalDTO.ParameterNode
        End Get
    End Property

    Public ReadOnly Property Method As Decimal? Implements IMethodCell.Method
        Get
            Return InternalDTO.Method
        End Get
    End Property

    Public ReadOnly Property MethodNode As Decimal? Implements IMethodCell.MethodNode
        Get
            Return InternalDTO.MethodNode
        End Get
    End Property

    Public ReadOnly Property Cell As Decimal? Implements IMethodCell.Cell
        Get
            Return InternalDTO.CellId
        End Get
    End Property

    Public ReadOnly Property PostActionFunction As String Implements IMethodCell.PostActionFunction
        Get
            Return InternalDTO.PostActionFunction
        End Get
    End Property

    Public ReadOnly Property Version As Decimal? Implements IMethodCell.Version
        Get
            Return InternalDTO.Version
        End Get
    End Property

    Public ReadOnly Property Reanalysis As Decimal? Implements IMethodCell.Reanalysis
        Get
            Return InternalDTO.Reanalysis
        End Get
    End Property

#End Region

#Region "      Input properties      "

    Public ReadOnly Property InputType As InputType Implements IMethodCell.InputType
        Get
            ' Falls back to keyboard input when there is no input identifier or its type is unset.
            Return If(InternalDTO.InputIdentifier?.InputType, Enums.InputType.Keyboard)
        End Get
    End Property

    Public ReadOnly Property SaveType As SaveType Implements IMethodCell.SaveType
        Get
            ' Falls back to the method result when there is no output identifier or its type is unset.
            Return If(InternalDTO.OutputIdentifier?.OutputType, Enums.SaveType.SaveMethodResult)
        End Get
    End Property

    Public ReadOnly Property IsInput As Boolean Implements IMethodCell.IsInput
        Get
            Return InternalDTO.IsInput
        End Get
    End Property

    Public ReadOnly Property IsOutput As Boolean Implements IMethodCell.IsOutput
        Get
            Return InternalDTO.IsOutput
        End Get
    End Property

    ''' <summary>
    ''' Writing the null check out this way gives the same result as
    ''' InputIdentifier?.ParameterGroup: Nothing when there is no input identifier, otherwise the
    ''' identifier's parameter group. The same pattern is used for the input parameter and method.
    ''' </summary>
    Public ReadOnly Property InputParameterProfile As Decimal? Implements IMethodCell.InputParameterProfile
        Get
            Return If(InternalDTO.InputIdentifier?.ParameterGroup IsNot Nothing, InternalDTO.InputIdentifier.ParameterGroup, Nothing)
        End Get
    End Property

    Public ReadOnly Property InputParameterProfileVersion As Decimal? Implements IMethodCell.InputParameterProfileVersion
        Get
            ' The version numbers come from fields on the record itself, not from InputIdentifier,
            ' so they are returned even when no input identifier is present.
            Return InternalDTO.InputPPVersion
        End Get
    End Property

    Public ReadOnly Property InputParameterDefinition As Decimal? Implements IMethodCell.InputParameterDefinition
        Get
            Return If(InternalDTO.InputIdentifier?.Parameter IsNot Nothing, InternalDTO.InputIdentifier.Parameter, Nothing)
        End Get
    End Property

    Public ReadOnly Property InputParameterDefinitionVersion As Decimal? Implements IMethodCell.InputParameterDefinitionVersion
        Get
            Return InternalDTO.InputPRVersion
        End Get
    End Property

    Public ReadOnly Property InputMethodDefinition As Decimal? Implements IMethodCell.InputMethodDefinition
        Get
            Return If(InternalDTO.InputIdentifier?.Method IsNot Nothing, InternalDTO.InputIdentifier.Method, Nothing)
        End Get
    End Property

    Public ReadOnly Property InputMethodDefinitionVersion As Decimal? Implements IMethodCell.InputMethodDefinitionVersion
        Get
            Return InternalDTO.InputMTVersion
        End Get
    End Property

    Public ReadOnly Property InputSource As String Implements IMethodCell.InputSource
        Get
            Return InternalDTO.InputIdentifier?.InputSource
        End Get
    End Property

    ''' <summary>
    ''' ValueF, ValueS and ValueR have no setters. In this class they change only through SaveValue,
    ''' and ValueR maps to the record's Value_R field.
    ''' </summary>
    Public ReadOnly Property ValueF As Double? Implements IMethodCell.ValueF
        Get
            Return InternalDTO.ValueF
        End Get
    End Property


    Public ReadOnly Property ValueS As String Implements IMethodCell.ValueS
        Get
            Return InternalDTO.ValueS
        End Get
    End Property

    Public ReadOnly Property ValueR As Double? Implements IMethodCell.ValueR
        Get
            Return InternalDTO.Value_R
        End Get
    End Property

#End Region

#Region "      Output properties      "

    ''' <summary>
    ''' Mirrors the input-side properties: if OutputIdentifier is missing, the output profile,
    ''' parameter and method all come back as Nothing, while the Save*Version properties still read
    ''' their own fields.
    ''' </summary>
    Public ReadOnly Property SaveParameterProfile As Decimal? Implements IMethodCell.SaveParameterProfile
        Get
            Return If(InternalDTO.OutputIdentifier?.ParameterGroup IsNot Nothing, InternalDTO.OutputIdentifier.ParameterGroup, Nothing)
        End Get
    End Property

    Public ReadOnly Property SaveParameterProfileVersion As Decimal? Implements IMethodCell.SaveParameterProfileVersion
        Get
            Return InternalDTO.SavePPVersion
        End Get
    End Property

    Public ReadOnly Property SaveParameterDefinition As Decimal? Implements IMethodCell.SaveParameterDefinition
        Get
            Return If(InternalDTO.OutputIdentifier?.Parameter IsNot Nothing, InternalDTO.OutputIdentifier.Parameter, Nothing)
        End Get
    End Property

    Public ReadOnly Property SaveParameterDefinitionVersion As Decimal? Implements IMethodCell.SaveParameterDefinitionVersion
        Get
            Return InternalDTO.SavePRVersion
        End Get
    End Property

    Public ReadOnly Property SaveMethodDefinition As Decimal? Implements IMethodCell.SaveMethodDefinition
        Get
            Return If(InternalDTO.OutputIdentifier?.Method IsNot Nothing, InternalDTO.OutputIdentifier.Method, Nothing)
        End Get
    End Property

    Public ReadOnly Property SaveMethodDefinitionVersion As Decimal? Implements IMethodCell.SaveMethodDefinitionVersion
        Get
            Return InternalDTO.SaveMTVersion
        End Get
    End Property

    Public ReadOnly Property SaveId As String Implements IMethodCell.SaveId
        Get
            Return InternalDTO.OutputIdentifier?.SaveId
        End Get
    End Property

#End Region

#Region "      Others      "

    ''' <summary>
    ''' The text comes from the record's Cell field, which is separate from the numeric Cell
    ''' property above (that one reads CellId).
    ''' </summary>
    Public Property ShortDescription As String Implements IMethodCell.ShortDescription
        Get
            Return InternalDTO.Cell 'CELL_SHORT_DESC
        End Get
        Set(value As String)
            ' VB's string <> treats Nothing and an empty string as equal, so replacing Nothing
            ' with "" neither stores the value nor raises a notification. The same holds for the
            ' other string setters here.
            If value <> ShortDescription Then
                InternalDTO.Cell = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property CellNode As Decimal? Implements IMethodCell.CellNode
        Get
            Return InternalDTO.CellNode
        End Get
        Set(value As Decimal?)
            ' The value is compared with IsEqualTo before it is written, so assigning the current
            ' value raises nothing.
            If Not value.IsEqualTo(CellNode) Then
                InternalDTO.CellNode = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property DisplayTitle As String Implements IMethodCell.DisplayTitle
        Get
            Return InternalDTO.DisplayTitle
        End Get
        Set(value As String)
            If value <> DisplayTitle Then
                InternalDTO.DisplayTitle = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property CellType As CellType Implements IMethodCell.CellType
        Get
            Return InternalDTO.CellType
        End Get
        Set(value As CellType)
            If Not value.IsEqualTo(CellType) Then
                InternalDTO.CellType = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property PositionX As Decimal Implements IMethodCell.PositionX
        Get
            Return InternalDTO.PositionX
        End Get
        Set(value As Decimal)
            If value <> PositionX Then
                InternalDTO.PositionX = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property PositionY As Decimal Implements IMethodCell.PositionY
        Get
            Return InternalDTO.PositionY
        End Get
        Set(value As Decimal)
            If value <> PositionY Then
                InternalDTO.PositionY = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property Align As String Implements IMethodCell.Align
        Get
            Return InternalDTO.Align
        End Get
        Set(value As String)
            If value <> Align Then
                InternalDTO.Align = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property WinSizeX As Decimal Implements IMethodCell.WinSizeX
        Get
            Return InternalDTO.WinSizeX
        End Get
        Set(value As Decimal)
            If value <> WinSizeX Then
                InternalDTO.WinSizeX = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property WinSizeY As Decimal Implements IMethodCell.WinSizeY
        Get
            Return InternalDTO.WinSizeY
        End Get
        Set(value As Decimal)
            If value <> WinSizeY Then
                InternalDTO.WinSizeY = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike IsMandatory, this setter also reports the new value through ValueChanged under the
    ''' IsProtected key, and does so before NotifyPropertyChanged. IsHidden follows the same order.
    ''' </summary>
    Public Property IsProtected As ThreeState Implements IMethodCell.IsProtected
        Get
            Return InternalDTO.IsProtected
        End Get
        Set(value As ThreeState)
            If Not value.IsEqualTo(IsProtected) Then
                InternalDTO.IsProtected = value
                ValueChanged(mProtected_STR, value)
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property IsMandatory As ThreeState Implements IMethodCell.IsMandatory
        Get
            Return InternalDTO.IsMandatory
        End Get
        Set(value As ThreeState)
            If Not value.IsEqualTo(IsMandatory) Then
                InternalDTO.IsMandatory = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property IsHidden As ThreeState Implements IMethodCell.IsHidden
        Get
            Return InternalDTO.IsHidden
        End Get
        Set(value As ThreeState)
            If Not value.IsEqualTo(IsHidden) Then
                InternalDTO.IsHidden = value
                ValueChanged(mHidden_STR, value)
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter builds a new list on every read, so adding to or removing from the returned list
    ''' leaves the record unchanged. To change the list, assign a whole new list.
    ''' </summary>
    Public Property ValueList As List(Of IValueListItem) Implements IMethodCell.ValueList
        Get
            Return InternalDTO.ValueList.Cast(Of IValueListItem).ToList
        End Get
        Set(value As List(Of IValueListItem))
            ' This setter has no equality check. It converts the list through WrapperConverter and
            ' reports it under the ValueList key on every assignment, and it never calls
            ' NotifyPropertyChanged.
            InternalDTO.ValueList = WrapperConverter.SetValueList(value).ToList
            ValueChanged(mValueList_STR, InternalDTO.ValueList)
        End Set
    End Property

    Public Property Unit As String Implements IMethodCell.Unit
        Get
            Return InternalDTO.Unit
        End Get
        Set(value As String)
            If value <> Unit Then
                InternalDTO.Unit = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property Format As String Implements IMethodCell.Format
        Get
            Return InternalDTO.Format
        End Get
        Set(value As String)
            If value <> Format Then
                InternalDTO.Format = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property CalculationFormula As String Implements IMethodCell.CalculationFormula
        Get
            Return InternalDTO.CalculationFormula
        End Get
        Set(value As String)
            If value <> CalculationFormula Then
                InternalDTO.CalculationFormula = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property RadioButtonGroup As String Implements IMethodCell.RadioButtonGroup
        Get
            Return InternalDTO.RadioButtonGroup
        End Get
        Set(value As String)
            If value <> RadioButtonGroup Then
                InternalDTO.RadioButtonGroup = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    'Is ReadOnly
    Public ReadOnly Property CommentRequired As NullableBool Implements IMethodCell.CommentRequired
        Get
            ' Exposed read-only, so this class gives no way to change it.
            Return InternalDTO.CommentRequired
        End Get
    End Property

    ''' <summary>
    ''' Each read wraps the record's spreadsheet in a new SpreadSheet object, so two reads return
    ''' different wrapper instances.
    ''' </summary>
    Public Property SpreadSheet As ISpreadSheet Implements IMethodCell.SpreadSheet
        Get
            Return New SpreadSheet(InternalDTO.SpreadSheet, API)
        End Get
        Set(value As ISpreadSheet)
            ' The assigned value must be the concrete SpreadSheet type; any other ISpreadSheet
            ' implementation makes CType throw InvalidCastException. Only its InternalDTO is kept,
            ' and it is then reported under the SpreadSheet key.
            InternalDTO.SpreadSheet = CType(value, SpreadSheet).InternalDTO
            ValueChanged(mSpreadSheet_STR, InternalDTO.SpreadSheet)
        End Set
    End Property

#End Region

#End Region
    ''' <summary>
    ''' Fetches the stored translations for Entity and passes each one's LocalizedProperties to
    ''' AdaptToCustomizationPropertyNames before returning them. SaveTranslations applies the
    ''' opposite mapping before writing.
    ''' </summary>
    Friend Function GetAllTranslations() As IEnumerable(Of ITranslation) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetAllTranslations
        Dim lTranslations As List(Of BusinessLayer.Interfaces.Model.TranslationDTO) =
                                InstanceAPI.BusinessObjectFactory.MultiLanguage.GetTranslations(Entity)

        For Each lTranslation In lTranslations
            AdaptToCustomizationPropertyNames(lTranslation.LocalizedProperties)
        Next

        Return lTranslations
    End Function

    ''' <summary>
    ''' Only delegates to the base implementation; the override exists so that the member can
    ''' satisfy the interface.
    ''' </summary>
    Friend Overrides Function GetTranslationInstance(aLanguageId As Integer) As ITranslation Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.GetTranslationInstance
        Return MyBase.GetTranslationInstance(aLanguageId)
    End Function

    ''' <summary>
    ''' The key renaming has to run before UpdateTranslations so the stored data uses entity-side
    ''' names. A Nothing list makes the For Each throw before anything is saved.
    ''' </summary>
    Friend Sub SaveTranslations(aTranslations As List(Of ITranslation)) Implements Global.RnD.Model.BaseTypes.ICustomizationObjectWithTranslations.SaveTranslations
        For Each lTranslation In aTranslations
            AdaptToEntityPropertyNames(lTranslation.LocalizedProperties)
        Next

        InstanceAPI.BusinessObjectFactory.MultiLanguage.UpdateTranslations(Entity, aTranslations)
    End Sub

    ''' <summary>
    ''' Since every call arrives at the three-value overload, the measurement-range check there also
    ''' covers callers that supply no raw value.
    ''' </summary>
    Public Overrides Sub SaveValue(aFloatValue As Double?, aStringValue As String, Optional aFormat As String = "", Optional aUnit As String = "", Optional aSkipFormatting As Boolean = False)
        'When not specifying the Raw Value, we assume that it is the same as the Decimal Value (that was passed as a parameter).
        SaveValue(aFloatValue, aStringValue, aFloatValue, aFormat, aUnit, aSkipFormatting)
    End Sub

    ''' <summary>
    ''' There are two paths. When a raw value exists and the record has a Component, measurement
    ''' ranges produce all three stored values. Otherwise Value_R may be reformatted, and the float
    ''' and string values go on to the base SaveValue.
    ''' </summary>
    Public Overloads Sub SaveValue(aFloatValue As Double?, aStringValue As String, aRawValue As Double?, Optional aFormat As String = "", Optional aUnit As String = "", Optional aSkipFormatting As Boolean = False) Implements IMethodCell.SaveValue

        'Test to see if we need to use measurement ranges.
        If aRawValue IsNot Nothing AndAlso InternalDTO.Component IsNot Nothing Then

            Dim lSampleMethodCell As IMethodCell = Nothing
            ' With a dilution set, the same cell is located in the sample's tree. The parameter
            ' group is matched on sample, group and node, the parameter on parameter and node, the
            ' method on method and node, and the cell on cell and node. The Single calls throw
            ' unless exactly one item matches, and each .Value throws if its identifier is
            ' Nothing. Only the cell step can return Nothing.
            If InternalDTO.Dilution.HasValue Then
                'Sample.MethodCells(cell).ValueF
                lSampleMethodCell = API.Sample.GetSample(InternalDTO.SampleId.Value).ParameterGroups.Single(Function(lParameterGroup)
                                                                                                              Return lParameterGroup.Sample.Value = InternalDTO.SampleId.Value AndAlso lParameterGroup.ParameterGroup.Value = InternalDTO.ParameterGroup.Value AndAlso lParameterGroup.ParameterGroupNode.Value = InternalDTO.ParameterGroupNode.Value
                                                                                                          End Function).Parameters.Single(Function(lParameter) lParameter.Parameter.Value = InternalDTO.Parameter.Value AndAlso lParameter.ParameterNode.Value = InternalDTO.ParameterNode.Value).Methods.Single(Function(lMethod) lMethod.Method.Value = InternalDTO.Method.Value AndAlso lMethod.MethodNode.Value = InternalDTO.MethodNode.Value).MethodCells.SingleOrDefault(Function(lMethodCell) lMethodCell.Cell.Value = InternalDTO.CellId.Value AndAlso lMethodCell.CellNode.Value = InternalDTO.CellNode.Value)
            End If

            Dim lDecimalValue As Decimal?
            If aRawValue Is Nothing Then
                lDecimalValue = Nothing
            Else
                ' Convert.ToDecimal(Double) throws OverflowException for NaN, for infinities, and
                ' for magnitudes beyond the decimal range; for example, 1e30 fails.
                lDecimalValue = Convert.ToDecimal(aRawValue.Value, CultureInfo.InvariantCulture)
            End If

            ' The sample cell's ValueF is passed only when a dilution led to a lookup. Without
            ' one, Nothing is passed.
            Dim lFormattedValue = InstanceAPI.BusinessObjectFactory.MeasurementRanges.HandleMeasurementRanges(lDecimalValue, lSampleMethodCell?.ValueF, InternalDTO)

            ' The raw, decimal and string values all come from the measurement-range result. On
            ' this path aFloatValue, aStringValue, aFormat, aUnit and aSkipFormatting are not
            ' used.
            InternalDTO.Value_R = lFormattedValue.RawValue
            InternalDTO.ValueF = lFormattedValue.DecimalValue
            InternalDTO.ValueS = lFormattedValue.StringValue

            ' This path does not call MyBase.SaveValue, so OnValueChanged is raised here directly
            ' with the values just stored.
            OnValueChanged(InternalDTO.ValueF, InternalDTO.ValueS)

        Else

            'We skip formatting when the aRawValue is the same as the Value_R (Meaning that the aStringValue should be saved as is!)
            If Nullable.Compare(aRawValue, InternalDTO.Value_R) <> 0 Then
                If aSkipFormatting Then
                    InternalDTO.Value_R = aRawValue
                Else
                    '-For input cell we save here the ValueR as formated (because we don't save the values on the Analysis analysis browser)
                    InternalDTO.Value_R = InstanceAPI.BusinessObjectFactory.ValueFormatter.FormatResult(If(aRawValue.HasValue, Convert.ToDecimal(aRawValue.Value, CultureInfo.InvariantCulture), CType(Nothing, Decimal?)), String.Empty, If(String.IsNullOrWhiteSpace(InternalDTO.Format), aFormat, InternalDTO.Format)).RawValue
                End If
            End If

            ' Value_R is settled before this call, so anything the base class raises while storing
            ' the float and string values already sees the updated raw value.
            MyBase.SaveValue(aFloatValue, aStringValue, aFormat, aUnit, aSkipFormatting)

        End If

    End Sub

    ''' <summary>
    ''' Persists by handing the whole cell to InstanceAPI.SaveMethodCell.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        InstanceAPI.SaveMethodCell(Me)
    End Sub

    Protected Overrides Sub OnValueChanged(aValueF As System.Nullable(Of Double), aValueS As String)
        ' Only the two grid cell types also report under the Value_S and Value_F keys, string
        ' first. Every cell type still reaches the base handler afterwards.
        If InternalDTO.CellType = Enums.CellType.GridCellView OrElse InternalDTO.CellType = Enums.CellType.GridCellInput Then
            ValueChanged(mValueS_STR, aValueS)
            ValueChanged(mValueF_STR, aValueF)
        End If

        MyBase.OnValueChanged(aValueF, aValueS)
    End Sub

End Class

End Namespace
