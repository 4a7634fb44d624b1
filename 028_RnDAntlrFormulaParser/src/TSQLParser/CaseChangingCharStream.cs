using System;
using Antlr4.Runtime;
using Antlr4.Runtime.Misc;

namespace RnD.AntlrFormulaParser.TSQLParser
{
    /// <summary>
    /// Hands the lexer the characters of a stream in one case (upper when upper is true), so a
    /// case-insensitive language can be lexed by a grammar written in one case. Token texts are
    /// still taken from the stream as it is.
    /// </summary>
    public class CaseChangingCharStream : ICharStream
    {
        private readonly ICharStream mStream;
        private readonly bool mUpper;

        public CaseChangingCharStream(ICharStream stream, bool upper)
        {
            mStream = stream ?? throw new ArgumentNullException(nameof(stream));
            mUpper = upper;
        }

        public int La(int i)
        {
            int c = mStream.La(i);
            if (c <= 0)
            {
                return c;
            }
            return mUpper ? char.ToUpperInvariant((char)c) : char.ToLowerInvariant((char)c);
        }

        public string GetText(Interval interval) => mStream.GetText(interval);
        public void Consume() => mStream.Consume();
        public int Mark() => mStream.Mark();
        public void Release(int marker) => mStream.Release(marker);
        public int Index => mStream.Index;
        public void Seek(int index) => mStream.Seek(index);
        public int Size => mStream.Size;
        public string SourceName => mStream.SourceName;
    }
}
