/*
 * Describes a button outcome: a function name, a standard action, and a list of name and value
 * string arguments held in ButtonResultArgumentDTO.
 */
namespace RnD.Common.Model
{
    using RnD.Common.Enums;
    using System.Collections.Generic;

    public class ButtonResultArgumentDTO
    {
        public string Name;

        public string Value;
    }

    public class ButtonResultDTO
    {
        public string FunctionName;

        public ButtonStandardAction StandardAction;

        public List<ButtonResultArgumentDTO> Arguments;
    }
}
