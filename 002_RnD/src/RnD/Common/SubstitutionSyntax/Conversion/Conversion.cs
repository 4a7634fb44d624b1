/*
 * Parses text as a decimal with the current culture; null or unparseable input returns -1, the
 * same as a parsed -1.
 */
using RnD.Common.Exceptions;

namespace RnD.Common.SubstitutionSyntax.Conversion
{
    public class Conversion : ISubstitutable
    {
        public decimal ToDecimal(string aParameter)
        {
            decimal vNum;
            if (!decimal.TryParse(aParameter, out vNum))
                return decimal.MinusOne;

            return vNum;
        }
    }
}
