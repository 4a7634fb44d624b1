' Resolves task-key substitution expressions against a task definition's list of keys.
' EvaluateObject passes the context to the base GetPropertyValue along with a map that is built on
' first use. The map's single "TaskKeys" entry calls EvaluateCurrentExpressionAsTaskKey. That
' method parses the template with GetTemplateInfo into a column type, a column ID and an index. It
' then filters the keys with GetMatchingTaskKeys and returns the ColumnValue at that index. A
' template that cannot be parsed, a missing match or an index out of range yields Nothing rather
' than an error.
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace SubstitutionEvaluators.PropertyEvaluators
    Public Class TaskPropertyEvaluator
        Inherits BasePropertyEvaluator

        Private mTaskPropertyMap As Dictionary(Of String, Func(Of TaskDefinitionFullDTO, String, ISubstitutionContextFactory, Object))

        ''' <summary>
        ''' Lists the object types whose keys GetMatchingTaskKeys matches by ShortDescription
        ''' instead of ColumnID. A type applies when the lowercased column type ends with its
        ''' GetDescription text.
        ''' </summary>
        Public ReadOnly SingleKeyIdentifiers() As ObjectType = {ObjectType.Attribute, ObjectType.InfoFieldDefinition, ObjectType.LocationType}

        Public Overrides Function EvaluateObject(ByVal aContext As Object, ByVal aPropertyName As String, ByVal aTemplate As String, ByVal aSubsContextFactory As ISubstitutionContextFactory) As Object
            Return GetPropertyValue(Of TaskDefinitionFullDTO)(aContext, aPropertyName, TaskPropertyMap, aTemplate, aSubsContextFactory)
        End Function

        Public Overrides Function OrderByChildList(aContext As Object) As Decimal
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Builds the map on first read; later reads return the same instance.
        ''' </summary>
        Private ReadOnly Property TaskPropertyMap As Dictionary(Of String, Func(Of TaskDefinitionFullDTO, String, ISubstitutionContextFactory, Object))
            Get
                If mTaskPropertyMap Is Nothing Then
                    InitializeTaskPropertyMap()
                End If
                Return mTaskPropertyMap
            End Get
        End Property

        Private Sub InitializeTaskPropertyMap()
            ' Only "TaskKeys" is mapped, and its lambda copies the DTO's TaskKeys into a List
            ' before matching.
            mTaskPropertyMap = New Dictionary(Of String, Func(Of TaskDefinitionFullDTO, String, ISubstitutionContextFactory, Object)) From {
                {"TaskKeys",
                Function(c, aTemplate, aSubsContextFactory) Me.EvaluateCurrentExpressionAsTaskKey(aTemplate, c.TaskKeys.ToList(), aSubsContextFactory)}
            }
        End Sub

        Private Function Clean(aColumn As String) As String
            ' Strips surrounding ] and double quotes, then unescapes \[ and \]; for example
            ' "Attr"] becomes Attr and 2] becomes 2.
            Return aColumn.Trim("]"c).Trim(Chr(34)).Replace(String.Format("\{0}", "["c), "[").Replace(String.Format("\{0}", "]"c), "]")
        End Function

        ''' <summary>
        ''' Evaluates the current expression as Task key.
        ''' </summary>
        ''' <param name="aSubsContextFactory">The subs context factory.</param>
        <Log>
        Protected Function EvaluateCurrentExpressionAsTaskKey(aTemplate As String,
 aContext As List(Of TaskKeyDTO),
 aSubsContextFactory As ISubstitutionContextFactory) As Object

            Dim lTaskKeys As List(Of TaskKeyDTO) = aContext

            ' Splitting on the double quote leaves a single piece when the template has no quote,
            ' so unquoted templates return Nothing here.
            If aTemplate.Split(Chr(34)).Count < 2 Then Return Nothing

            Dim lTemplateInfo As TaskSubstitutionSyntaxTemplateInfo = GetTemplateInfo(aTemplate)
            If lTemplateInfo Is Nothing OrElse String.IsNullOrEmpty(lTemplateInfo.ColumnType) Then
                Return Nothing
            Else
                Try
                    Dim lTaskKeyElements As List(Of TaskKeyDTO) = GetMatchingTaskKeys(lTemplateInfo, aContext)
                    If lTaskKeyElements IsNot Nothing AndAlso lTaskKeyElements.Count > 0 Then
                        ' Index is zero-based, so an index at or past the match count returns
                        ' Nothing instead of throwing.
                        If lTaskKeyElements.Count <= lTemplateInfo.Index Then Return Nothing
                        Return lTaskKeyElements(lTemplateInfo.Index).ColumnValue
                    Else
                        Return Nothing
                    End If
                Catch ex As Exception
                    ' Failures are logged with the parsed template info and then swallowed, so
                    ' callers only ever receive Nothing.
                    Log.Error($"Matching Task Key '{lTemplateInfo.ToString()}' in the context of '{lTaskKeys.GetType().Name}' failed: {ex}")

                    Return Nothing
                End Try
            End If
        End Function

        Public Function GetTemplateInfo(aTemplate As String) As TaskSubstitutionSyntaxTemplateInfo
            ' Splits on each [ that has no backslash before it, so escaped brackets stay inside a
            ' part; x["Attr"]["Col"][2] gives the parts x, "Attr"], "Col"] and 2].
            Dim lTemplateItems As String() = New System.Text.RegularExpressions.Regex($"(?<!\\)\{CChar("[")}").Split(aTemplate)
            If lTemplateItems.Length < 2 Then
                Log.Error($"Substitution syntax template '{aTemplate}' is not correct.")
                Return Nothing
            End If

            Dim columnType = lTemplateItems(1)
            Dim columnID As String

            Dim lastItemInt As Integer
            ' If the last part is numeric, it is the index and the part before it is the column
            ' ID. Otherwise the last part is the ID and Index stays 0, because TryParse sets it to
            ' 0 on failure. The example above yields Attr, Col and 2.
            Dim isLastItemNumeric As Boolean = Integer.TryParse(Clean(lTemplateItems.Last()), lastItemInt)
            If isLastItemNumeric Then
                columnID = lTemplateItems(lTemplateItems.Count - 2)
            Else
                columnID = lTemplateItems(lTemplateItems.Count - 1)
            End If

            Return New TaskSubstitutionSyntaxTemplateInfo() With {.ColumnType = Clean(columnType),
                .ColumnID = Clean(columnID),
                .Index = lastItemInt}
        End Function

        Public Function GetMatchingTaskKeys(aTemplateInfo As TaskSubstitutionSyntaxTemplateInfo, aTaskKeys As List(Of TaskKeyDTO)) As List(Of TaskKeyDTO)
            Dim lTaskKeys As List(Of TaskKeyDTO)

            ' Column types ending in a SingleKeyIdentifiers description match on ShortDescription,
            ' except the three exact codes listed; all others match on ColumnID. Every string
            ' comparison here is case-sensitive.
            If SingleKeyIdentifiers.Any(Function(e) aTemplateInfo.ColumnType.ToLowerInvariant().EndsWith(e.GetDescription())) AndAlso
                Not aTemplateInfo.ColumnType = "RndvAu" AndAlso
                Not aTemplateInfo.ColumnType = "RndvIe" AndAlso
                Not aTemplateInfo.ColumnType = "RndvLo" Then
                lTaskKeys = aTaskKeys.Where(Function(tk) tk.ColumnType.Equals(aTemplateInfo.ColumnType) AndAlso
                                            tk.ShortDescription.Equals(aTemplateInfo.ColumnID)).ToList()
            Else
                lTaskKeys = aTaskKeys.Where(Function(tk) tk.ColumnType.Equals(aTemplateInfo.ColumnType) AndAlso
                                            tk.ColumnID.Equals(aTemplateInfo.ColumnID)).ToList()
            End If

            Return lTaskKeys
        End Function

    End Class

    ''' <summary>
    ''' Holds the parsed form of a template; ToString yields, for example, Attr-Col-2 for log
    ''' messages.
    ''' </summary>
    Public Class TaskSubstitutionSyntaxTemplateInfo
        Public ColumnType As String
        Public ColumnID As String
        Public Index As Integer

        Public Overrides Function ToString() As String
            Return $"{ColumnType}-{ColumnID}-{Index}"
        End Function
    End Class
End Namespace
