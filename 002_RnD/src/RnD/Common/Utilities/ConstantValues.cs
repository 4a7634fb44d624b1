/*
 * Mutable public statics holding a date-time format pattern and a task size setting.
 */
namespace RnD.Common.Utilities
{
    public class ConstantValues
    {
        public ConstantValues()
        {
        }

        public static string NormalDatePattern = "yyyy-MM-dd-HH-mm-ss";
        public static int TimedEventManagerTaskSize = 7;
    }
}
