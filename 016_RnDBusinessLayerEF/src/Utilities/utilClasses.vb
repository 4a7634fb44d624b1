' Turns filter input into named Entity Framework ObjectParameters and placeholder text for query
' strings, and formats entity keys as text. GetTypeSafeValue asks GetTypeOfProperty for a column's
' CLR type and parses the raw string into a Value. CreateObjectParameter(Value) then picks the
' populated field and calls a typed overload. Each overload appends to one shared parameter list
' and returns "@paramN", where N is the list count plus one. So the placeholders written into
' query text and the ObjectParametersArray passed with that query must come from the same
' QueryHelper instance.
Imports RnD.Common
Imports System.Data.Entity
Imports RnD.Common.Enums
Imports RnD.Common.MetaData
Imports RnD.Model.EF
Imports RnD.Common.Interfaces
Imports PostSharp.Patterns.Contracts
Imports System.Data.Entity.Core.Objects
Imports RnD.Model.EF.MetaData

Namespace Utilities

    Public Class QueryHelper


        ''' <summary>
        ''' Parameter names are derived from this list's count, so it is both the parameter store
        ''' and the naming counter.
        ''' </summary>
        Private mObjectParameters As New List(Of System.Data.Entity.Core.Objects.ObjectParameter)

        ''' <summary>
        ''' Returns a copy taken at call time, so parameters created afterwards are not included;
        ''' read it after all placeholders have been generated.
        ''' </summary>
        Public ReadOnly Property ObjectParametersArray As ObjectParameter()
            Get
                Return mObjectParameters.ToArray()
            End Get
        End Property
        ''' <summary>
        ''' Exposes the live list; removing entries lowers the count that later names are built
        ''' from, which can produce a name already in use.
        ''' </summary>
        Public ReadOnly Property ObjectParameters As List(Of System.Data.Entity.Core.Objects.ObjectParameter)
            Get
                Return mObjectParameters
            End Get
        End Property

        ''' <summary>
        ''' Fields are checked in a fixed order (date, decimal, double, string) and the first one
        ''' set wins. Null input, or a Value whose fields are all unset with an empty or null
        ''' string, returns Nothing and adds no parameter. IsEnum is not consulted here.
        ''' </summary>
        Public Function CreateObjectParameter(ByVal aValue As Value) As String

            If (aValue Is Nothing) Then
                Return Nothing
            End If

            If aValue.DateValue IsNot Nothing Then
                ' The date is unwrapped so the DateTimeOffset overload is chosen; the decimal and
                ' double fields are passed as nullables, so the Decimal? and Double? overloads
                ' handle them.
                Return CreateObjectParameter(aValue.DateValue.Value)

            ElseIf (aValue.DecimalValue IsNot Nothing) Then

                Return CreateObjectParameter(aValue.DecimalValue)

            ElseIf (aValue.DoubleValue IsNot Nothing) Then

                Return CreateObjectParameter(aValue.DoubleValue)

            ElseIf Not String.IsNullOrEmpty(aValue.StringValue) Then

                Return CreateObjectParameter(aValue.StringValue)

            Else

                Return Nothing

            End If
        End Function


        Public Function CreateObjectParameter(ByVal aValueList As List(Of Value)) As String

            Dim result As String = ""

            For Each lValue As Value In aValueList

                ' The count rises with each Add below, so each element gets the next number.
                Dim paramName = String.Format("param{0}", ParameterCounter + 1)

                Dim ObjectParameter = New ObjectParameter(paramName, GetType(Decimal))
                ObjectParameter.Value = lValue.DecimalValue
                mObjectParameters.Add(ObjectParameter)

                result = result & "@" & paramName & ","

            Next

            Return result.Substring(0, result.Length - 1)

        End Function


        Public Function CreateObjectParameter(ByVal aValue As String) As String
            Dim paramName = String.Format("param{0}", ParameterCounter + 1)

            Dim ObjectParameter = New ObjectParameter(paramName, GetType(String))
            ObjectParameter.Value = aValue
            mObjectParameters.Add(ObjectParameter)

            Return "@" & paramName
        End Function

        Public Function CreateObjectParameter(ByVal aValue As Decimal) As String
            Dim paramName = String.Format("param{0}", ParameterCounter + 1)

            Dim ObjectParameter = New ObjectParameter(paramName, GetType(Decimal))
            ObjectParameter.Value = aValue
            mObjectParameters.Add(ObjectParameter)

            Return "@" & paramName
        End Function

        ''' <summary>
        ''' The lookup order is entity metadata first, then a fixed table of column-type codes. The
        ''' metadata path returns the declared type as it is, so it may be nullable. The table path
        ''' unwraps Nullable(Of T) at the end.
        ''' </summary>
        Public Function GetTypeOfProperty(ByVal aColumnType As String, ByVal aColumnId As String, Optional ByVal aValue As String = "") As Type
            If aColumnType Is Nothing Then
                Throw New ArgumentNullException("aColumnType")
            End If
            If aColumnId Is Nothing Then
                Throw New ArgumentNullException("aColumnId")
            End If

            Dim loEntityMetaData As EntityMetaData = RnD.BusinessLayer.EF.Common.ReflectionHelper.GetEntityMetaData(aColumnType)

            If loEntityMetaData IsNot Nothing Then
                ' Property names match case-insensitively, e.g. "amount" finds a property named
                ' "Amount".
                Dim loPropertyMetaData As PropertyMetaData = loEntityMetaData.Properties.FirstOrDefault(Function(x) String.Equals(x.PropertyName, aColumnId, StringComparison.OrdinalIgnoreCase))

                If loPropertyMetaData IsNot Nothing Then
                    Return loPropertyMetaData.Type
                End If
            End If

            ' If the metadata entity implements IFilterableEntity but has no matching property,
            ' the column is treated as text.
            If loEntityMetaData IsNot Nothing AndAlso GetType(IFilterableEntity).IsAssignableFrom(loEntityMetaData.Type) Then

                Return GetType(String)

            End If

            Dim lPropertyType As Type = Nothing
            ' Codes are compared case-insensitively, and several codes share one record type (ME
            ' and SCME both use RndvScMe). GetPropertyType throws InconsistencyException when the
            ' column is not a property of that record.
            If aColumnType.Equals("SC", StringComparison.OrdinalIgnoreCase) Then

                lPropertyType = GetPropertyType(Of SampleSequenceRecord)(aColumnId)

            ElseIf aColumnType.Equals("RQ", StringComparison.OrdinalIgnoreCase) Then

                lPropertyType = GetPropertyType(Of RequestRecord)(aColumnId)

            ElseIf aColumnType.Equals("ST", StringComparison.OrdinalIgnoreCase) Then

                lPropertyType = GetPropertyType(Of SampleTypeRecord)(aColumnId)

            ElseIf aColumnType.Equals("RT", StringComparison.OrdinalIgnoreCase) Then

                lPropertyType = GetPropertyType(Of RequestTemplateRecord)(aColumnId)

            ElseIf aColumnType.Equals("ME", StringComparison.OrdinalIgnoreCase) Then

                lPropertyType = GetPropertyType(Of RnD.Model.EF.RndvScMe)(aColumnId)

            ElseIf aColumnType.Equals("CH", StringComparison.OrdinalIgnoreCase) Then

                lPropertyType = GetPropertyType(Of RnD.Model.EF.RndvCh)(aColumnId)

            ElseIf aColumnType.Equals("PT", StringComparison.OrdinalIgnoreCase) Then

                lPropertyType = GetPropertyType(Of RnD.Model.EF.RndvPt)(aColumnId)

            ElseIf aColumnType.Equals("WS", StringComparison.OrdinalIgnoreCase) Then

                lPropertyType = GetPropertyType(Of RnD.Model.EF.RndvWs)(aColumnId)

            ElseIf aColumnType.Equals("DC", StringComparison.OrdinalIgnoreCase) Then

                lPropertyType = GetPropertyType(Of RnD.Model.EF.RndvDc)(aColumnId)

            ElseIf aColumnType.Equals("SCME", StringComparison.OrdinalIgnoreCase) Then

                lPropertyType = GetPropertyType(Of RnD.Model.EF.RndvScMe)(aColumnId)

            ElseIf aColumnType.Equals("RQRQ", StringComparison.OrdinalIgnoreCase) Then

                lPropertyType = GetPropertyType(Of RnD.Model.EF.RndvRqRq)(aColumnId)

            ElseIf aColumnType.Equals("SHORT_DESC", StringComparison.OrdinalIgnoreCase) Then

                lPropertyType = GetPropertyType(Of RequestTemplateRecord)(aColumnId)

            ElseIf aColumnType.Equals("RndvStAu", StringComparison.OrdinalIgnoreCase) Then

                lPropertyType = GetType(String)

            ElseIf aColumnType.Equals("RndvEqEq", StringComparison.OrdinalIgnoreCase) Then
                lPropertyType = GetPropertyType(Of RnD.Model.EF.RndvEqEq)(aColumnId)

            ElseIf aColumnType.Equals("RndvRqSc", StringComparison.OrdinalIgnoreCase) Then

                lPropertyType = GetPropertyType(Of RnD.Model.EF.RndvRqSc)(aColumnId)

            ElseIf aColumnType.Equals("RndvPc", StringComparison.OrdinalIgnoreCase) Then
                lPropertyType = GetType(String)

            ElseIf aColumnType.Equals("RndvScMe", StringComparison.OrdinalIgnoreCase) Then

                ' For this code only the "RndvEq" column is given a type.
                If aColumnId.Equals("RndvEq", StringComparison.OrdinalIgnoreCase) Then
                    lPropertyType = GetType(String)
                End If

            ElseIf aColumnType.Equals("RndvUs", StringComparison.OrdinalIgnoreCase) Then

                ' For this code only the two USERNAME column ids are given a type.
                If aColumnId.Equals("USERNAME-PlannedExecutor", StringComparison.OrdinalIgnoreCase) OrElse aColumnId.Equals("USERNAME-Executor", StringComparison.OrdinalIgnoreCase) Then

                    lPropertyType = GetType(String)

                End If

            ElseIf aColumnType.Equals("RndvPcTypes", StringComparison.OrdinalIgnoreCase) Then

                lPropertyType = GetPropertyType(Of RnD.Model.EF.RndvPcTypes)(aColumnId)

            Else
                ' Any code not listed above is rejected.
                Throw New ArgumentException(String.Format("Unsupported column type: '{0}'", aColumnType), "aColumnType")
            End If

            ' Unwraps Nullable(Of T) so that, for example, Decimal? comes back as Decimal.
            If lPropertyType.IsGenericType AndAlso lPropertyType.GetGenericTypeDefinition() = GetType(Nullable(Of )) Then
                'For Nullable types Nullable(Of T) return T
                Return Nullable.GetUnderlyingType(lPropertyType)
            Else
                Return lPropertyType
            End If

        End Function

        Public Function GetTypeSafeValue(aColumnType As String, aColumnID As String, aValue As String) As Value
            Dim lType As Type = GetTypeOfProperty(aColumnType, aColumnID, aValue)
            Dim result As Value

            If lType Is GetType(String) Then

                result = New Value With {
                        .StringValue = aValue
                    }

            ElseIf lType Is GetType(Decimal) OrElse lType Is GetType(Decimal?) Then

                result = New Value With {
                    .DecimalValue = Decimal.Parse(aValue)
                }

            ElseIf lType Is GetType(Double) OrElse lType Is GetType(Double?) Then

                result = New Value With {
                    .DoubleValue = Double.Parse(aValue)
                }

            ElseIf lType Is GetType(DateTimeOffset) Then

                result = New Value With {.DateValue = DateTimeOffset.Parse(aValue)}

            ElseIf lType Is GetType(DateTimeOffset?) Then

                ' A nullable DateTimeOffset arrives only from the metadata path; it is parsed with
                ' RoundtripKind and the current culture, while the non-nullable branch uses the
                ' default parse.
                result = New Value With {.DateValue = DateTimeOffset.Parse(aValue, Nothing, Globalization.DateTimeStyles.RoundtripKind)}

            ElseIf lType Is GetType(NullableBool) Then

                ' NullableBool values stay as text and are flagged with IsEnum rather than being
                ' converted.
                result = New Value With {
                    .StringValue = aValue,
                    .IsEnum = True
                }

            Else

                ' Any resolved type not listed above fails here with the type name in the message.
                Throw New Exception(String.Format("Unhandled type: '{0}'", lType.ToString()))

            End If

            Return result

        End Function

        ''' <summary>
        ''' The operator name is lower-cased, so matching ignores case. Comparison names map to SQL
        ''' symbols, while "startswith", "contains" and "notcontains" come back as keywords for the
        ''' caller to handle. Unrecognised operators are returned unchanged.
        ''' </summary>
        Public Function GetOperator(aColumnType As String, aValue As Value, aOperator As String) As String
            Select Case aOperator.ToLower()
                Case "eq"
                    Return "="
                Case "gt"
                    Return ">"
                Case "gteq"
                    Return ">="
                Case "lt"
                    Return "<"
                Case "doesnotcontain"
                    Return "<>"
                Case "startswith"
                    Return "StartsWith"
                Case "contains"
                    Return "contains"
                Case "notcontains"
                    Return "notcontains"
            End Select
            Return aOperator
        End Function


        ''' <summary>
        ''' Looks up a public instance property by name, ignoring case; the property's declared type
        ''' is returned, nullable or not.
        ''' </summary>
        Private Shared Function GetPropertyType(Of T)(aColumnID As String) As Type
            Dim lType As Type = GetType(T)
            Dim lPropertyInfo As System.Reflection.PropertyInfo = lType.GetProperty(aColumnID, System.Reflection.BindingFlags.IgnoreCase Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public)

            If lPropertyInfo Is Nothing Then
                Throw New Exceptions.InconsistencyException(String.Format("Cannot find the '{0}' property on the '{1}' type.", aColumnID, lType))
            End If

            Return lPropertyInfo.PropertyType
        End Function


        ''' <summary>
        ''' Equals the number of parameters already created, so the first name produced is "param1".
        ''' </summary>
        Private ReadOnly Property ParameterCounter As Integer
            Get
                Return mObjectParameters.Count
            End Get
        End Property

        ''' <summary>
        ''' Uses the value constructor, so the parameter type is taken from the value itself rather
        ''' than declared up front.
        ''' </summary>
        Private Function CreateObjectParameter(ByVal aValue As Integer) As String
            Dim paramName = String.Format("param{0}", ParameterCounter + 1)

            Dim ObjectParameter = New ObjectParameter(paramName, aValue)
            mObjectParameters.Add(ObjectParameter)

            Return "@" & paramName
        End Function

        ''' <summary>
        ''' Called by CreateObjectParameter(Value) for decimal values; the parameter type comes from
        ''' the boxed value.
        ''' </summary>
        Public Function CreateObjectParameter(ByVal aValue As Decimal?) As String
            Dim paramName = String.Format("param{0}", ParameterCounter + 1)

            Dim ObjectParameter = New ObjectParameter(paramName, aValue)
            mObjectParameters.Add(ObjectParameter)

            Return "@" & paramName
        End Function

        Private Function CreateObjectParameter(ByVal aValue As Double?) As String
            Dim paramName = String.Format("param{0}", ParameterCounter + 1)

            Dim ObjectParameter = New ObjectParameter(paramName, aValue)
            mObjectParameters.Add(ObjectParameter)
            Return "@" & paramName
        End Function

        Private Function CreateObjectParameter(ByVal aValue As DateTimeOffset) As String
            Dim paramName = String.Format("param{0}", ParameterCounter + 1)

            Dim ObjectParameter = New ObjectParameter(paramName, aValue)
            mObjectParameters.Add(ObjectParameter)
            Return "@" & paramName
        End Function
    End Class

    ''' <summary>
    ''' Carries one parsed filter value. GetTypeSafeValue sets one typed field, or the string plus
    ''' IsEnum for NullableBool columns.
    ''' </summary>
    Public Class Value
        Public Property StringValue As String
        Public Property DateValue As DateTimeOffset? = Nothing
        Public Property DecimalValue As Decimal? = Nothing
        Public Property IsEnum As Boolean = False
        Public Property DoubleValue As Double? = Nothing
    End Class

    Public Class EntityHelpers

        ''' <summary>
        ''' Formats the entity's key values in key order as "{v1;v2}". For key values 5 and "X" the
        ''' result is "{5;X}". When no key is found the result is an empty string.
        ''' </summary>
        Public Shared Function GetIdString(ByVal aObject As Object) As String

            Dim lResult As String = ""

            Dim lKey As System.Data.Entity.Core.EntityKey = RnD.BusinessLayer.EF.Common.ReflectionHelper.GetEntityKey(aObject)

            Dim loStringBuilder As New System.Text.StringBuilder()

            If lKey IsNot Nothing Then

                loStringBuilder.Append("{")

                Dim lCounter = 0

                For Each lMember In lKey.EntityKeyValues
                    lCounter += 1

                    loStringBuilder.Append(lMember.Value)

                    ' The separator is added only between values, so a single-member key gives
                    ' "{5}".
                    If lCounter < lKey.EntityKeyValues.Length Then
                        loStringBuilder.Append(";")
                    End If

                Next

                loStringBuilder.Append("}")

                lResult = loStringBuilder.ToString()

            End If

            Return lResult

        End Function


    End Class

End Namespace
