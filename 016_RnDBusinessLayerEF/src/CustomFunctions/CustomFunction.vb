' Serves the ICustomFunction operations in three ways. Method-cell post-backs are passed on to
' SampleMethodCellsPostAction. A single formula is evaluated against variables the caller
' supplies. Custom functions are listed by reflecting over CustomFunctionResolver.ExportedTypes
' and reading the CustomFunctionAttribute on each type. GetCustomFunctions turns an object-type
' string into a CustomFunctionType and then calls GetCustomFunctionsByType, which builds the DTO
' list, adds an optional blank entry and sorts the result.
Imports System.Reflection
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.Interfaces.CustomFunctions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.CustomFunctionTypes
Imports RnD.Common.Enums
Imports RnD.Attributes
Imports RnD.Common.Model
Imports RnD.Common.SolverTypes
Imports RnD.Common.Exceptions
Imports RnD.Model.Repositories.Base
Imports RnD.Model.Repositories
Imports RnD.Model.ORM
Imports PostSharp
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Calculation
Imports RnD.BusinessLayer.EF.Common
Imports RnD.FormulaEvaluator.NCalc
Imports RnD.Customizations.Interfaces
Imports RnD.Customizations.Enums

Namespace CustomFunctions

    Public Class CustomFunction : Inherits BusinessObject : Implements ICustomFunction

        ''' <summary>
        ''' The post-action object built in CalculationFunctionPostBack receives this shared logger
        ''' along with the session.
        ''' </summary>
        Shared Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(CustomFunction))

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Function CalculationFunctionPostBack(aSelectedCellId As Decimal?, aTargetCf As String, aMethod As MethodFullDTO, aPostActionType As PostActionType) As PostActionResult(Of MethodFullDTO) _
        Implements ICustomFunction.CalculationFunctionPostBack
            ' A new post-action object is built for each call, and its result is returned
            ' unchanged.
            Return New SampleMethodCellsPostAction(Session, Log).ExecutePostActions(aSelectedCellId, aTargetCf, aMethod, aPostActionType)
        End Function

        Public Function ExecuteSimpleNumericCalculation(aCalculationOptions As BasicCalculationDTO) As PostActionResult(Of MethodFullDTO) _
        Implements ICustomFunction.ExecuteSimpleNumericCalculation

            Dim lCellValueTypeGetter = New CellValueTypeGetter()
            Dim lCalculatedCells = New Dictionary(Of String, ICalculatedCell)

            Dim lVariables = New Dictionary(Of String, IValueType)
            ' The sheet holds only this one calculated cell, under the id "Cell1", so its formula
            ' can refer to the supplied variables and to no other cells.
            Dim lBasicCalculatedCell = New BasicCalculatedCell("Cell1", aCalculationOptions.Formula, aCalculationOptions.Format, lCellValueTypeGetter)

            lCalculatedCells.Add(lBasicCalculatedCell.Id, lBasicCalculatedCell)

            ' The numeric, string and empty variables all go into one dictionary. A name that
            ' appears in two of these collections makes Dictionary.Add throw on the second entry.
            For Each lAddNumericVariable In aCalculationOptions.NumericVariables
                lVariables.Add(lAddNumericVariable.Key, New NumericValue(lAddNumericVariable.Value))
            Next

            For Each lAddStringVariable In aCalculationOptions.StringVariables
                lVariables.Add(lAddStringVariable.Key, New StringValue(lAddStringVariable.Value))
            Next

            For Each lEmptyVariable In aCalculationOptions.EmptyVariables
                lVariables.Add(lEmptyVariable.Key, EmptyValue.Instance)
            Next

            Dim lSheet = New BasicSheet(lVariables, lCalculatedCells, New VariableReplacer(Nothing))
            Dim lFormulaEvaluator = New ConcreteFormulaEvaluatorFactory().GetSheetEvaluator(lSheet)
            ' The evaluator works on the same cell instance that was added to lCalculatedCells, so
            ' the result is read back from lBasicCalculatedCell below.
            lFormulaEvaluator.Evaluate(lSheet.GetCalculatedCells())

            ' Resolved alone decides the outcome. An unresolved cell still reports WasPerformed
            ' True, together with Succeeded False, Failed True and an empty FormattedValueDTO.
            If lBasicCalculatedCell.Resolved Then
                ' The numeric and string values are both passed to the formatter, along with the
                ' caller's format.
                Dim lFormat = New ValueFormatter(Me.Session).FormatResult(lBasicCalculatedCell.GetNumericValue, lBasicCalculatedCell.GetStringValue, aCalculationOptions.Format)
                Return New PostActionResult(Of MethodFullDTO) With {.CalculationResult = New CalculationResultDTO() With {.Succeeded = True, .WasPerformed = True}, .Failed = False, .FormatResult = lFormat}
            Else
                Return New PostActionResult(Of MethodFullDTO) With {.CalculationResult = New CalculationResultDTO() With {.Succeeded = False, .WasPerformed = True}, .Failed = True, .FormatResult = New FormattedValueDTO()}
            End If

        End Function


        Public Function GetPostBackCustomFunctions() As List(Of String) Implements ICustomFunction.GetPostBackCustomFunctions

            ' Null entries and types that do not implement ICustomFunctionCalculationPostBack are
            ' dropped before the attributes are read.
            Dim lResultList = (From lSearchedType In Me.CustomFunctionResolver.ExportedTypes
                               Where lSearchedType IsNot Nothing
                               Where GetType(ICustomFunctionCalculationPostBack).IsAssignableFrom(lSearchedType)
                               Select lSearchedType).ToList()

            ' SelectMany flattens the attributes. A type with two CustomFunctionAttribute
            ' instances adds two descriptions, and a type with none adds nothing.
            Dim lFiltered = lResultList.SelectMany(Function(lCustomFunction) lCustomFunction.GetCustomAttributes(Of CustomFunctionAttribute)(), Function(lCustomFunction, lVal) lVal.CustomFunctionShortDescription).ToList()

            ' The blank entry is added only when something was found. An empty result stays empty
            ' and has no placeholder.
            If lFiltered.Count > 0 Then lFiltered.Insert(0, "")
            ' Sorting takes place after the insert. For example, {"B","A"} becomes {"","B","A"}
            ' and then {"","A","B"}.
            lFiltered.Sort()

            Return lFiltered

        End Function

        Friend Function GetCustomFunctions(aObjectType As String) As List(Of CustomFunctionDTO) Implements ICustomFunction.GetCustomFunctions

            Dim lObjectType As CustomFunctionType

            ' "MethodCell" and "InfoField" are aliases. Any other string is parsed as a
            ' CustomFunctionType name, and a string that fails to parse raises a BusinessException
            ' with a translated message.
            If aObjectType = "MethodCell" Then
                lObjectType = CustomFunctionType.CalculationFunction
            ElseIf aObjectType = "InfoField" Then
                lObjectType = CustomFunctionType.InfoFieldCalculationFunction
            Else
                If Not [Enum].TryParse(aObjectType, lObjectType) Then Throw New BusinessException(GetTranslatedException("NotCustomFunctionType"))
            End If

            ' With the default arguments, the returned list has a " " blank entry whenever at
            ' least one function matches.
            Return GetCustomFunctionsByType(lObjectType)

        End Function

        Friend Function GetCustomFunctionsByType(aCustomFunctionType As CustomFunctionType, Optional aInsertBlankFirstValue As Boolean = False, Optional aSkipBlankValue As Boolean = False) As List(Of CustomFunctionDTO) _
        Implements ICustomFunction.GetCustomFunctionsByType

            Dim lFiltered = New List(Of CustomFunctionDTO)

            ' The query is deferred and runs when the loop below enumerates it.
            Dim lResultList = From x In Me.CustomFunctionResolver.ExportedTypes
                              Where x.GetCustomAttributes().OfType(Of CustomFunctionAttribute)().Any()

            For Each lSearchedType In lResultList
                If lSearchedType Is Nothing Then Continue For
                For Each listAttr In lSearchedType.GetCustomAttributes().OfType(Of CustomFunctionAttribute)()

                    ' The attribute's CustomFunctionType holds several types. Each matching
                    ' attribute on a type adds its own DTO.
                    If listAttr.CustomFunctionType.Contains(aCustomFunctionType) Then

                        Dim lArgumentsAttribute = lSearchedType.GetCustomAttributes().OfType(Of CustomFunctionArgumentsAttribute)().FirstOrDefault()
                        ' An empty short description falls back to "<id;version>". For example, id
                        ' 12 with version 3 gives "<12;3>".
                        Dim lCustomFunctionInfo = New CustomFunctionDTO() With {.ShortDescription = If(String.IsNullOrEmpty(listAttr.CustomFunctionShortDescription), $"<{listAttr.CustomFunctionId};{listAttr.CustomFunctionVersion}>", listAttr.CustomFunctionShortDescription),
                                                                                .CustomFunctionType = aCustomFunctionType,
                                                                                .ImplementedInterfaces = (From x In lSearchedType.GetInterfaces Select x.Name),
                                                                                .CustomFunctionArguments = lArgumentsAttribute?.Arguments}
                        lFiltered.Add(lCustomFunctionInfo)

                    End If

                Next
            Next

            ' The blank entry is " " by default and "" when aInsertBlankFirstValue is set. It is
            ' left out when aSkipBlankValue is set or nothing matched.
            If lFiltered.Count > 0 AndAlso Not aSkipBlankValue Then
                Dim lBlankValueText = " "
                If aInsertBlankFirstValue Then lBlankValueText = ""

                lFiltered.Insert(0, New CustomFunctionDTO() With {.ShortDescription = lBlankValueText,
                                                                  .CustomFunctionType = aCustomFunctionType})
            End If

            ' OrderBy decides the final position of every entry, the blank one included, so the
            ' Insert(0) position above does not last.
            Return lFiltered.OrderBy(Function(x) x.ShortDescription).ToList

        End Function

    End Class

End Namespace
