/*
 * Drives the ANTLR formula and T-SQL grammars directly. Each test lexes and parses a string, walks
 * the tree with a listener that collects nodes, and then checks the collected items, the token
 * stream or the error state. VariableCollector and SqlCollector keep their findings in public
 * lists that the tests read after ParseTreeWalker.Default.Walk returns, so each list is in walk
 * order.
 */
using System.Collections.Generic;
using System.Linq;
using Antlr4.Runtime;
using Antlr4.Runtime.Tree;
using RnD.AntlrFormulaParser.TSQLParser;
using Xunit;

namespace RnD.Tests.CSharp
{
    public class Part028Tests
    {
        /// <summary>
        /// Each entry is the variableexpr child's context type name, a colon and the variable's
        /// full text, so one string checks both the kind of accessor and its extent.
        /// </summary>
        private class VariableCollector : CalculationBaseListener
        {
            public readonly List<string> Variables = new List<string>();
            public override void EnterVariable(CalculationParser.VariableContext context) =>
                Variables.Add(context.variableexpr().GetType().Name + ":" + context.GetText());
        }

        private class SqlCollector : TSQLParserBaseListener
        {
            public readonly List<string> Found = new List<string>();
            public override void EnterConstant(TSQLParserParser.ConstantContext context) => Found.Add("const " + context.GetText());
            public override void EnterTable_name(TSQLParserParser.Table_nameContext context) => Found.Add("table " + context.table.GetText());
        }

        [Fact]
        public void Formula_variables_are_accessor_chains_and_functions_are_not_variables()
        {
            // The Sum call and the literals 2 and true yield no entries; only the two accessor
            // chains inside the call do.
            var lTokens = new CommonTokenStream(new global::Calculation.ClsCalculationLexer(new AntlrInputStream("Sum(a.b[2], x['k y'].z) * 2 and true")));
            var lParser = new global::Calculation.ClsCalculationParser(lTokens);
            var lCollector = new VariableCollector();
            ParseTreeWalker.Default.Walk(lCollector, lParser.formula());

            Assert.Equal(0, lParser.NumberOfSyntaxErrors);
            Assert.Equal(new[] { "ArrayaccessorContext:a.b[2]", "PropertyaccessorContext:x['k y'].z" }, lCollector.Variables);
            // spaces stay in the stream, so the callers can rebuild the formula from the tokens
            Assert.Equal("Sum(a.b[2], x['k y'].z) * 2 and true", string.Concat(lTokens.GetTokens().Where(t => t.Type != TokenConstants.Eof).Select(t => t.Text)));
        }

        [Fact]
        public void Sql_constants_and_tables_are_found_and_comments_have_the_refused_types()
        {
            // The lexer reads through CaseChangingCharStream, yet the collected table name keeps
            // its written casing, RndtSc.
            var lTokens = new CommonTokenStream(new TSQLParserLexer(new CaseChangingCharStream(
                new AntlrInputStream("select a.x from RndtSc a where a.y = 'v' and a.z > 3.5 -- c"), true)));
            var lParser = new TSQLParserParser(lTokens);
            var lTree = lParser.select_statement_standalone();
            var lCollector = new SqlCollector();
            ParseTreeWalker.Default.Walk(lCollector, lTree);

            Assert.Null(lTree.exception);
            // The table in the from clause is entered before the where-clause constants, and the
            // column references a.x, a.y and a.z add nothing.
            Assert.Equal(new[] { "table RndtSc", "const 'v'", "const 3.5" }, lCollector.Found);
            // SqlQueryMethods refuses a query holding a token of type 202 or 203
            Assert.Equal(203, lTokens.GetTokens().Single(t => t.Text == "-- c").Type);
            Assert.Equal(202, TSQLParserLexer.COMMENT);
        }

        [Fact]
        public void Sql_with_a_second_statement_is_marked_failed()
        {
            var lParser = new TSQLParserParser(new CommonTokenStream(new TSQLParserLexer(new CaseChangingCharStream(
                new AntlrInputStream("select x from t; drop table t"), true))));
            // Removing the listeners keeps ANTLR's default console reports quiet, and the failure
            // is still recorded in the returned context's exception.
            lParser.RemoveErrorListeners();
            Assert.NotNull(lParser.select_statement_standalone().exception);
        }
    }
}
