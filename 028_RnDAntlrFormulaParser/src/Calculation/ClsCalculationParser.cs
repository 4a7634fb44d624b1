using Antlr4.Runtime;

namespace Calculation
{
    /// <summary>The formula parser the business layer creates (AntlrParser.GetParser).</summary>
    public class ClsCalculationParser : CalculationParser
    {
        public ClsCalculationParser(ITokenStream input) : base(input)
        {
        }
    }
}
