using Antlr4.Runtime;

namespace RnD.AntlrFormulaParser
{
    /// <summary>
    /// The base of every rule context of both grammars (option contextSuperClass). The runtime's
    /// ParserRuleContext has a field start and a property Start (and stop/Stop), which a
    /// Visual Basic caller cannot tell apart; these properties stand in front of both.
    /// </summary>
    public class ParserRuleContextWithBounds : ParserRuleContext
    {
        public ParserRuleContextWithBounds()
        {
        }

        public ParserRuleContextWithBounds(ParserRuleContext parent, int invokingStateNumber)
            : base(parent, invokingStateNumber)
        {
        }

        public new IToken Start => base.Start;

        public new IToken Stop => base.Stop;
    }
}
