using Antlr4.Runtime;

namespace Calculation
{
    /// <summary>The formula lexer the business layer creates (AntlrParser.GetTokens).</summary>
    public class ClsCalculationLexer : CalculationLexer
    {
        public ClsCalculationLexer(ICharStream input) : base(input)
        {
        }
    }
}
