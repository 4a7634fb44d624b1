Imports Antlr4.Runtime
Imports Antlr4.Runtime.Sharpen
Imports Antlr4.Runtime.Tree
Imports System.Data.Common
Imports System.Data.Entity.Infrastructure
Imports System.Data.SqlClient
Imports System.IO
Imports System.Linq.Expressions
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports LorriVio.Logger
Imports RnD.AntlrFormulaParser
Imports RnD.AntlrFormulaParser.TSQLParser
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.SubstitutionSyntax
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.QueryObject
Imports RnD.Common
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Model.EF
Imports RnD.SubstitutionSyntax
Imports RnD.SubstitutionSyntax.SubstitutionEvaluators

Namespace QueryObject
    Public Class SqlQueryMethods
        Inherits BusinessObject
        Implements ISqlQueryMethods

        ''' <summary>
        ''' Runs once before any use of the type, so the shared Log is set before any method here
        ''' logs to it.
        ''' </summary>
        Shared Sub New()
            Log = LogManager.GetLogger(GetType(SqlQueryMethods))
        End Sub

        ''' <summary>
        ''' Friend constructor; the session it passes to the base is what ValidateQuery,
        ''' ExecuteQuery and the substitution methods later read through Session.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Function to remove comments form SQL query
        ''' </summary>
        ''' <param name="aQuery">Query to be cleaned</param>
        ''' <return>Cleaned query</return>
        ''' <exception cref="InvalidOperationException">Injection threat detected</exception>
        Public Shared Function TryGetCleanSqlQuery(aQuery As String) As String
            ' Works on a copy and edits it from the last regex match back to the first, so a
            ' replacement never shifts the indexes of matches still to be handled.
            Dim lSql = aQuery
            Dim lMatches As MatchCollection

            ' The first alternative matches whole string literals, with doubled quotes inside
            ' them, so that comment markers or line breaks inside a literal are not treated as
            ' SQL; the other alternatives match a tab, CR or LF, a line comment and a block
            ' comment.
            lMatches = Regex.Matches(lSql, "('(''|[^'])*')|[\t\r\n]|(--[^\r\n]*)|(/\*[\w\W]*?(?=\*/)\*/)", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

            Dim i As Integer
            For i = lMatches.Count - 1 To 0 Step -1
                Dim lMatch = lMatches(i)

                ' Only matches that are not quoted literals are replaced, each by one space, so
                ' "a--x" followed by a newline becomes "a" plus two spaces.
                If (Not lMatch.Value.StartsWith("'")) OrElse (Not lMatch.Value.EndsWith("'")) Then
                    lSql = String.Concat(lSql.Substring(0, lMatch.Index), " ", lSql.Substring(lMatch.Index + lMatch.Length))
                End If
            Next i

            ' Literals are matched again so that runs of spaces inside quotes are kept; only runs
            ' of two or more spaces outside literals are handled below.
            lMatches = Regex.Matches(lSql, "'([^']|'')*'|[ ]{2,}", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

            Dim j As Integer
            For j = lMatches.Count - 1 To 0 Step -1
                Dim lMatch = lMatches(j)
                If (Not lMatch.Value.StartsWith("'")) OrElse (Not lMatch.Value.EndsWith("'")) Then
                    ' Cuts the run except for its last character, so "a   b" (three spaces at
                    ' index 1) keeps the text from index 3 on and gives "a b".
                    lSql = lSql.Substring(0, lMatch.Index) + lSql.Substring(lMatch.Index + lMatch.Length - 1)
                End If
            Next j
            lSql = lSql.Trim()

            ' Final gate on the cleaned text: a semicolon or any of the listed data-changing
            ' keywords outside a string literal makes the query invalid, while the same words
            ' inside quotes match the literal alternative and pass.
            lMatches = Regex.Matches(lSql, "('(''|[^'])*')|(;)|(\b(ALTER|RENAME|TRUNCATE|BACKUP|RESTORE|CREATE|DELETE|DROP|EXEC(UTE){0,1}|INSERT( +INTO){0,1}|MERGE|UPDATE)\b)", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

            For Each k As Integer In Enumerable.Range(0, lMatches.Count).Reverse()
                Dim lMatch = lMatches(k)
                Dim lValue = lMatch.Value.Trim()
                If Not String.IsNullOrWhiteSpace(lValue) Then
                    If Not lValue.StartsWith("'") OrElse Not lValue.EndsWith("'") Then
                        ' The message carries the original, uncleaned query, not lSql.
                        Throw New InvalidOperationException($"Invalid SQL statement: {vbCrLf} {aQuery}")
                    End If
                End If
            Next

            ' Returns the query without comments and line breaks, with spaces collapsed, but with
            ' keyword case and literals unchanged.
            Return lSql
        End Function

#Region "ParseSql - returns command with parameters and corrected SQL query"
        Friend Shared Function ParseSQL(aQuery As String, Optional aSubstitutions As List(Of SubstitutionExpression) = Nothing _
                                        ) As Tuple(Of String, List(Of SqlParameter))
            ' The char array is shared by lexing and by the listener, which copies slices from it
            ' by character index, so both must see the same text.
            Dim lCharField = aQuery.ToCharArray()
            Dim lTokenStream = GetTokenStream(lCharField)
            If lTokenStream Is Nothing Then
                Return Nothing
            End If

            Dim lParser = New TSQLParserParser(lTokenStream)


            ' A new listener for every call, because it keeps the constants and tables of one
            ' parse in instance lists.
            Dim lListener = New SQLListener()

            Dim lTree = lParser.select_statement_standalone()
            Dim lSelect = lTree.select_statement()
            Dim lCall = lTree.procedure_call()

            ' The tree is walked only when the root, the select statement and its query
            ' expression, or the procedure call and each of its constants, parsed without a
            ' recorded exception; a part that is absent counts as valid.
            If lTree.exception Is Nothing AndAlso (lSelect Is Nothing OrElse (lSelect.exception Is Nothing AndAlso
                                                    lSelect.query_expression()?.exception Is Nothing)) AndAlso
                                                   (lCall Is Nothing OrElse (lCall.exception Is Nothing AndAlso
                                                    Not lCall.constant().Any(Function(x) Not x.exception Is Nothing))
                ) Then
                ParseTreeWalker.Default.Walk(lListener, lTree)

                ' Without substitutions string literals just lose their quotes; with them,
                ' substitution values are spliced into literals that contain substitution text.
                If aSubstitutions Is Nothing OrElse aSubstitutions.Count = 0 Then
                    Return lListener.GetParameterizedQuery(lCharField)
                Else
                    Return lListener.GetParameterizedQueryWithSubstitution(lCharField, aSubstitutions)
                End If
            End If

            Return Nothing
        End Function



        ''' <summary>
        ''' Lexes the whole query up front and rejects it when any token has a type in
        ''' SQLListener.ForbiddenTypes; returns Nothing for blank text as well.
        ''' </summary>
        Private Shared Function GetTokenStream(aQuery() As Char) As CommonTokenStream
            If String.IsNullOrWhiteSpace(New String(aQuery)) Then
                Return Nothing
            End If

            Dim lInput = New AntlrInputStream(aQuery, aQuery.Length)
            Dim lLexer As New TSQLParserLexer(New TSQLParser.CaseChangingCharStream(lInput, True))
            Dim lTokenStream = New CommonTokenStream(lLexer)
            ' Fill reads tokens up to and including EOF, so Size counts the EOF token and the scan
            ' below stops just before it.
            lTokenStream.Fill()

            ' ForbiddenTypes holds two raw token type numbers, so these checks depend on the token
            ' numbering of the generated lexer.
            Dim lTypes = SQLListener.ForbiddenTypes

            'scan all tokens in quest for tokens of the forbidden types
            Dim lAllTokens = lTokenStream.GetTokens(0, lTokenStream.Size - 2, lTypes)
            If Not lAllTokens Is Nothing AndAlso
                lAllTokens.Count > 0 Then
                'in case if at least one forbidden token was found
                Return Nothing
            End If

            Return lTokenStream
        End Function

#End Region

#Region "Execute query"

        ''' <summary>
        ''' Builds a ready SqlCommand on the given connection from the parameterized query; throws
        ''' on a missing connection but returns Nothing when ParseSQL rejects the SQL.
        ''' </summary>
        Friend Shared Function GetSqlCommand(aSql As String, aSubstitutions As List(Of SubstitutionExpression),
                                             aSqlConnection As SqlConnection) As SqlCommand
            If aSqlConnection Is Nothing Then
                Throw New ArgumentNullException("aSqlConnection", "Can not create SqlCommand becase now SqlConnection was provided")
            End If

            Dim lResult = ParseSQL(aSql, aSubstitutions)
            If lResult Is Nothing Then
                Return Nothing
            End If
            Dim lCmd = New SqlCommand(lResult.Item1, aSqlConnection)

            ' Parameters are added in the order ParseSQL made them, matching the @p numbering in
            ' the command text.
            For Each lParam In lResult.Item2
                lCmd.Parameters.Add(lParam)
            Next

            Return lCmd
        End Function

        ''' <summary>
        ''' Checks a query by running it on the store connection behind the EF context, after
        ''' cleaning and substitution, inside a transaction that is rolled back in every case.
        ''' </summary>
        Friend Function ValidateQuery(aQuery As String) As String Implements ISqlQueryMethods.ValidateQuery
            Dim lContext = TryCast(DirectCast(Session.Context, IObjectContextAdapter).ObjectContext.Connection,
                                     Entity.Core.EntityClient.EntityConnection)


            ' Called for its exception: forbidden statements throw InvalidOperationException here,
            ' before anything reaches the database, and its result is what the method returns.
            Dim lCleanedQuery = TryGetCleanSqlQuery(aQuery)
            Dim lChangedQuery = GetChangedQueryAfterSubstitution(aQuery)

            Using lTransaction = lContext.StoreConnection.BeginTransaction
                Using lCommand As DbCommand = lContext.StoreConnection.CreateCommand()
                    lCommand.CommandType = CommandType.Text
                    lCommand.Connection = lContext.StoreConnection
                    lCommand.Transaction = lTransaction
                    Try
                        lCommand.CommandText = lChangedQuery
                        ' Opening the reader is enough for the server to compile and start the
                        ' query; no rows are read.
                        Using lReader = lCommand.ExecuteReader()
                        End Using
                    Catch ex As Exception
                        Log.Error($"Query validation failed. Query: {lChangedQuery}; Error: {ex.ToString}")
                        ' The full exception is logged together with the substituted query, but
                        ' only its message goes on in the BusinessException.
                        Throw New BusinessException(ex.Message)
                    Finally
                        ' In the Finally block, so the rollback runs on success and on failure
                        ' alike.
                        lTransaction.Rollback()
                    End Try
                End Using
            End Using

            ' Returns the cleaned query, not the substituted one, so substitution text stays in
            ' what the caller keeps.
            Return lCleanedQuery
        End Function

        Friend Function ExecuteQuery(aQuery As String) As List(Of String)
            Dim lHelper = New SqlQueryReaderHelper(Session, aQuery, Me, Nothing)

            ' The selector turns column 0 of each record into a string, so the list has one entry
            ' per row holding its first column.
            Return lHelper.GetQueryResult(Of List(Of String), String)(Function(x) x.GetValue(0).ToString(), False, Nothing)

        End Function

        ''' <summary>
        ''' Cleans the query and then replaces substitution text with values from a context built
        ''' from the session user, its language, the database context and an optional object.
        ''' </summary>
        Friend Function GetChangedQueryAfterSubstitution(aQuery As String, Optional aContext As IHasInfocardsAndAttributes = Nothing) As String
            Dim lSubstitutionContext = New SubstitutionEvaluationContext(Session.CustomizationObjectFactory)
            Dim lUser = New UserFullDTO()

            lSubstitutionContext.ContextProviderFactory = New SubstitutionContextFactory()
            lUser.LanguageId = Session.LanguageId
            lUser.ID = Session.User.UserId
            lUser.UserName = Session.User.Username

            lSubstitutionContext.User = lUser
            lSubstitutionContext.DatabaseContext = Session.CustomizationObjectFactory.AdvancedAPI.DatabaseContext

            If aContext IsNot Nothing Then
                ' Exact type comparison, so a subclass of any of these types matches no branch; an
                ' object of any other type is ignored and no object slot is set.
                If aContext.GetType() = GetType(SampleFullDTO) Then
                    lSubstitutionContext.Sample = DirectCast(aContext, SampleFullDTO)
                ElseIf aContext.GetType() = GetType(RequestFullDTO) Then
                    lSubstitutionContext.Request = DirectCast(aContext, RequestFullDTO)
                ElseIf aContext.GetType() = GetType(SpecificationFullDTO) Then
                    lSubstitutionContext.Specification = DirectCast(aContext, SpecificationFullDTO)
                ElseIf aContext.GetType() = GetType(PlateFullDTO) Then
                    lSubstitutionContext.Plate = DirectCast(aContext, PlateFullDTO)
                ElseIf aContext.GetType() = GetType(SchedulerEventFullDTO) Then
                    lSubstitutionContext.SchedulerEvent = DirectCast(aContext, SchedulerEventFullDTO)
                ElseIf aContext.GetType() = GetType(BillOfMaterialItemFullSubstitutionDTO) Then
                    lSubstitutionContext.BomItem = DirectCast(aContext, BillOfMaterialItemFullSubstitutionDTO)
                End If
            End If


            ' Cleaning runs before substitution, so the keyword check sees only the query as
            ' written, not the substituted values.
            Dim lCleanedQuery = TryGetCleanSqlQuery(aQuery)
            Dim lChangedQuery = SubstitutionSyntax.Substitute(lCleanedQuery, lSubstitutionContext)

            Return lChangedQuery
        End Function


        ''' <summary>
        ''' Returns the substitutions found in the query with values filled from the given table, or
        ''' Nothing when filling reports failure.
        ''' </summary>
        Friend Function GetSubstitutionsFromQuery(aQuery As String, aSubstitutionValues As DataTable) As List(Of SubstitutionExpression)
            Dim lSubstitutions = SubstitutionSyntax.GetSubstitutions(aQuery)

            If EvaluatorBase.FillInSubstitutionsValues(lSubstitutions, aSubstitutionValues, aQuery) Then
                Return lSubstitutions
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the substitutions found in the query with no values filled in.
        ''' </summary>
        Friend Function GetSubstitutions(aQuery As String) As List(Of SubstitutionExpression)
            Dim lSubstitutions = SubstitutionSyntax.GetSubstitutions(aQuery)

            Return lSubstitutions
        End Function

#End Region

#Region "SQL parsing"
        ''' <summary>
        ''' Parse tree listener that records each constant and table name with its character span,
        ''' then rebuilds the query text from those spans.
        ''' </summary>
        Private NotInheritable Class SQLListener
            Inherits TSQLParserBaseListener

            Public Sub New()
            End Sub

            Friend Function GetParameterizedQuery(aQuery As Char()) As Tuple(Of String, List(Of SqlParameter))
                ' The resolver ignores the span and returns only the unquoted literal text.
                Return GetParameterizedQueryInternal(aQuery, Function(x, start, [end]) UnquoteLiteral(x))
            End Function

            ''' <summary>
            ''' Takes the text after the first quote and before the last character, then undoubles
            ''' quotes: "N'O''Hara'" has its quote at 1, Substring(2, 7) gives "O''Hara", and the
            ''' result is "O'Hara".
            ''' </summary>
            Private Shared Function UnquoteLiteral(aLiteral As String) As String
                Dim lStart = aLiteral.IndexOf("'"c)
                Return aLiteral.Substring(lStart + 1, aLiteral.Length - lStart - 2).Replace("''", "'")
            End Function

            Friend Function GetParameterizedQueryWithSubstitution(aQuery As Char(),
                                                          aSubstitutions As List(Of SubstitutionExpression)) As Tuple(Of String, List(Of SqlParameter))
                ' The builder is created once and captured by the lambda, which clears it on every
                ' call, so results from different literals never mix.
                Dim lSubstitutions = aSubstitutions
                Dim lBuilder = New StringBuilder(503)

                Return GetParameterizedQueryInternal(aQuery, Function(x, start, [end])
                                                                 ' Picks substitutions strictly inside the literal's
                                                                 ' span, with start and end being the positions of
                                                                 ' its first and last character in the query.
                                                                 Dim lSubstitutionsInRange = lSubstitutions.Where(
                                                                      Function(y) y.StartPosition > start AndAlso y.EndPosition < [end]).ToList()
                                                                 If lSubstitutionsInRange.Count = 0 Then
                                                                     Return UnquoteLiteral(x)
                                                                 End If

                                                                 Dim lYStr = x.ToCharArray()

                                                                 'check if matches signature
                                                                 If lSubstitutionsInRange.Count() = 1 AndAlso
                                                                    lYStr.Length = lSubstitutionsInRange(0).Template.Length + 2 + 2 Then
                                                                     Return lSubstitutionsInRange(0).Value.ToString()
                                                                 End If

                                                                 lYStr = x.ToCharArray()
                                                                 Dim lStartIdx = 1
                                                                 lBuilder.Clear()
                                                                 For Each lToken In lSubstitutionsInRange
                                                                     ' Copies the text between substitutions; with the
                                                                     ' literal's quote at 10, a substitution from 12 to
                                                                     ' 14 and the closing quote at 16, it copies one
                                                                     ' character from offset 1, appends the value, moves
                                                                     ' to offset 5 and copies one more character.
                                                                     WriteData(lStartIdx, lToken.StartPosition - start - lStartIdx, lYStr, lBuilder)
                                                                     lBuilder.Append($"{lToken.Value}")
                                                                     lStartIdx = lToken.EndPosition - start + 1
                                                                 Next

                                                                 ' The length end - start - lStartIdx stops just
                                                                 ' before the literal's last character, so the
                                                                 ' closing quote is never copied.
                                                                 WriteData(lStartIdx, [end] - start - lStartIdx, lYStr, lBuilder)

                                                                 Return lBuilder.ToString()
                                                             End Function)
            End Function

            ''' <summary>
            ''' Copies the source text between recorded spans and, in place of each span, writes a
            ''' parameter name for a constant or a possibly mapped table name.
            ''' </summary>
            Private Function GetParameterizedQueryInternal(aQuery As Char(), aParameterResolver As ParameterResolver) _
                As Tuple(Of String, List(Of SqlParameter))

                Dim lParams = New List(Of SqlParameter)

                ' With nothing recorded, the query comes back unchanged with an empty parameter
                ' list.
                If mOrder.Count = 0 Then
                    Return Tuple.Create(New String(aQuery), lParams)
                End If

                ' All three lists are sorted by start index, so the n-th CONSTANT entry in mOrder
                ' is mConstants(n) and the n-th TABLE entry is mTables(n); the walk order alone is
                ' not relied on.
                mConstants = mConstants.OrderBy(Function(x) x.Start.StartIndex).ToList()
                mTables = mTables.OrderBy(Function(x) x.Start.StartIndex).ToList()
                mOrder = mOrder.OrderBy(Function(x) x.Item2).ToList()

                Dim lMax = mOrder.Count
                Dim i = 0
                Dim lConstIdx = 0
                Dim lTableIdx = 0
                Dim lSourceIdx = 0

                Dim lBuilder = New StringBuilder(1001)

                While i < lMax
                    Dim lToken = mOrder(i)
                    WriteData(lSourceIdx, lToken.Item2 - lSourceIdx, aQuery, lBuilder)
                    Select Case lToken.Item1

                        Case TK_TP.CONSTANT
                            ' Parameter names follow constant order in the text: "WHERE a = 5 AND
                            ' b = 'x'" becomes "WHERE a = @p0 AND b = @p1".
                            Dim lParamName = $"@p{lConstIdx}"
                            lBuilder.Append(lParamName)
                            lParams.Add(GetSqlParameter(lParamName, mConstants(lConstIdx), aParameterResolver))
                            lConstIdx += 1

                        Case TK_TP.TABLE

                            Dim lTable = mTables(lTableIdx)
                            HandleTable(lTable, aQuery, lBuilder)
                            lTableIdx += 1
                    End Select

                    ' Skips past the span's stop index, which is inclusive, so the original
                    ' constant or table text is not copied.
                    lSourceIdx = lToken.Item3 + 1

                    i += 1
                End While

                ' Copies the text after the last span up to the end of the query.
                WriteData(lSourceIdx, aQuery.Length - lSourceIdx, aQuery, lBuilder)

                Return Tuple.Create(lBuilder.ToString(), lParams)
            End Function

            ''' <summary>
            ''' Appends aCnt characters of aSrc starting at aIdx; a count of zero appends nothing.
            ''' </summary>
            Private Shared Sub WriteData(aIdx As Integer, aCnt As Integer, aSrc As Char(), aBuffer As StringBuilder)
                If aCnt = 0 Then
                    Exit Sub
                End If
                Dim lTarget = New Char(0 To aCnt - 1) {}

                ' Buffer.BlockCopy counts in bytes, so character offsets and counts are scaled by
                ' lCharLen.
                Buffer.BlockCopy(aSrc, aIdx * lCharLen, lTarget, 0, aCnt * lCharLen)

                aBuffer.Append(lTarget)
            End Sub


            ''' <summary>
            ''' Writes any qualifier before the table part as it stands, then the table part,
            ''' switched to its mapped name when one exists; when there is no table part, nothing is
            ''' appended.
            ''' </summary>
            Private Shared Sub HandleTable(aTableCtx As TSQLParserParser.Table_nameContext, aSrc As Char(), aBuffer As StringBuilder)
                Dim lTableCtx = aTableCtx.table
                If (lTableCtx Is Nothing) Then
                    Exit Sub
                End If

                Dim lStartIdx = lTableCtx.Start.StartIndex
                Dim lPrevIdx = aTableCtx.Start.StartIndex

                If lStartIdx > lPrevIdx Then
                    WriteData(aTableCtx.Start.StartIndex, lStartIdx - lPrevIdx, aSrc, aBuffer)
                End If

                Dim lText = lTableCtx.GetText()
                ' Only names with the derived table prefix are looked up; names missing from the
                ' map are written unchanged.
                If lText.StartsWith(mTablePrefix) Then
                    Dim lView As String = Nothing
                    If mTablesMap.TryGetValue(lText, lView) Then
                        lText = lView
                    End If
                End If

                aBuffer.Append(lText)
            End Sub

            Private Shared Function GetSqlParameter(aParam As String, aToken As TSQLParserParser.ConstantContext, aParameterResolver As ParameterResolver) As SqlParameter
                Dim lParamObj = New SqlParameter()
                lParamObj.ParameterName = aParam
                SetParameterValue(lParamObj, aToken, aParameterResolver)
                Return lParamObj
            End Function

            ''' <summary>
            ''' Strings go through the resolver; DECIMAL tokens must fit Int32 and FLOAT tokens
            ''' Decimal, both parsed with CustomConstants.Culture, so a value like 3000000000 throws
            ''' ConversionException; another kind of constant leaves Value unset.
            ''' </summary>
            Private Shared Sub SetParameterValue(aParameter As SqlParameter, aToken As TSQLParserParser.ConstantContext, aParameterResolver As ParameterResolver)
                Dim lStr = aToken.STRING
                If (Not lStr Is Nothing) Then
                    aParameter.Value = aParameterResolver(lStr.GetText(), aToken.Start.StartIndex, aToken.Stop.StopIndex)
                    Exit Sub
                End If

                Dim lItemD = aToken.DECIMAL
                Dim lInt As Int32
                If (Not lItemD Is Nothing) Then
                    If (Int32.TryParse(lItemD.GetText(), System.Globalization.NumberStyles.Any, CustomConstants.Culture,
                                       lInt)) Then
                        aParameter.Value = lInt
                    Else
                        Throw New ConversionException($"Invalid Integer value provided: {lItemD.GetText()}")
                    End If
                End If

                Dim lItemF = aToken.FLOAT
                Dim lDec As Decimal
                If (Not lItemF Is Nothing) Then
                    If (Decimal.TryParse(lItemF.GetText(), System.Globalization.NumberStyles.Any, CustomConstants.Culture,
                                         lDec)) Then
                        aParameter.Value = lDec
                        Exit Sub
                    End If
                    Throw New ConversionException($"Invalid Decimal value provided: {lItemF.GetText()}")
                End If
            End Sub

#Region "Constants"
            ''' <summary>
            ''' Used as bytes per character for the byte offsets of Buffer.BlockCopy in WriteData.
            ''' </summary>
            Private Shared lCharLen As Integer = Len(New Char())
            ''' <summary>
            ''' Gives "Rndt"; shared initializers run in textual order, so both prefixes must stay
            ''' above mTablesMap, whose builder reads them.
            ''' </summary>
            Private Shared mTablePrefix As String = "RndvSc".Substring(0, 3) & "t"
            Private Shared mViewPrefix As String = "RndvSc".Substring(0, 4)
            ''' <summary>
            ''' Built once when the listener type is initialized, from the types found by
            ''' reflection.
            ''' </summary>
            Private Shared mTablesMap As Dictionary(Of String, String) = GetTableMaps()
            ''' <summary>
            ''' Read by GetTokenStream before any parsing.
            ''' </summary>
            Friend Shared ReadOnly ForbiddenTypes As BitSet = GetTypes()
#End Region

#Region "Auxilary Methods"
            ''' <summary>
            ''' For each exported IEntity type whose name starts with the view prefix, maps the name
            ''' with the table prefix in its place to the type name: type "RndvAbc" gives key
            ''' "RndtAbc".
            ''' </summary>
            Private Shared Function GetTableMaps() As Dictionary(Of String, String)
                Dim lResult = New Dictionary(Of String, String)()

                Dim lBaseType = GetType(IEntity)

                For Each lType In Assembly.GetAssembly(GetType(RnDConnection)).ExportedTypes.Where(
                                        Function(x) lBaseType.IsAssignableFrom(x))

                    Dim lTypeName = lType.Name
                    If (Not lTypeName.StartsWith(mViewPrefix)) Then
                        Continue For
                    End If

                    ' Dictionary.Add throws on a duplicate key, so two such types with the same
                    ' name would make the listener type fail to initialize.
                    lResult.Add($"{mTablePrefix}{lTypeName.Substring(4)}", lTypeName)
                Next

                Return lResult
            End Function

            Private Shared Function GetTypes() As BitSet
                ' Marks the two lexer token types that make GetTokenStream reject a query.
                Dim lRes = New BitSet()
                lRes.[Set](203)
                lRes.[Set](202)
                Return lRes
            End Function

            Private Enum TK_TP
                CONSTANT
                TABLE
            End Enum

#End Region

#Region "Listener Members"

            Public Overrides Sub EnterConstant(context As TSQLParserParser.ConstantContext)
                mConstants.Add(context)
                ' Keeps the kind and the inclusive start and stop character indexes of the
                ' constant, which GetParameterizedQueryInternal uses to cut the text.
                mOrder.Add(Tuple.Create(TK_TP.CONSTANT, context.Start.StartIndex, context.Stop.StopIndex))
                MyBase.EnterConstant(context)
            End Sub


            Public Overrides Sub EnterTable_name(context As TSQLParserParser.Table_nameContext)
                mTables.Add(context)
                ' Same record for a table name, so tables and constants share one ordering by
                ' position.
                mOrder.Add(Tuple.Create(TK_TP.TABLE, context.Start.StartIndex, context.Stop.StopIndex))
                MyBase.EnterTable_name(context)
            End Sub

#End Region

#Region "Auxilary fields"
            ''' <summary>
            ''' Instance lists filled during one tree walk, so a listener must not be reused for a
            ''' second query.
            ''' </summary>
            Private mConstants As List(Of TSQLParserParser.ConstantContext) = New List(Of TSQLParserParser.ConstantContext)
            Private mTables As List(Of TSQLParserParser.Table_nameContext) = New List(Of TSQLParserParser.Table_nameContext)
            Private mOrder As List(Of Tuple(Of TK_TP, Integer, Integer)) =
                        New List(Of Tuple(Of TK_TP, Integer, Integer))

#End Region

#Region "Auxilary types"
            ''' <summary>
            ''' Gets the literal's token text and its start and stop character indexes in the query,
            ''' and returns the parameter value.
            ''' </summary>
            Private Delegate Function ParameterResolver(aParam As String, aStart As Integer, aEnd As Integer) As String

#End Region

        End Class

#End Region

        Friend Function GetLogger() As ILog
            Return Log
        End Function

        ''' <summary>
        ''' Created on first access, with the current session, and then reused for the life of this
        ''' object.
        ''' </summary>
        Private ReadOnly Property SubstitutionSyntax As SubstitutionSyntax.SubstitutionSyntax
            Get
                If mSubstitutionSyntax Is Nothing Then
                    mSubstitutionSyntax = New SubstitutionSyntax.SubstitutionSyntax(Session)
                End If
                Return mSubstitutionSyntax
            End Get
        End Property

        Private mSubstitutionSyntax As SubstitutionSyntax.SubstitutionSyntax

        Private Shared ReadOnly Log As ILog


    End Class

End Namespace
