/*
 * A dialog title with an ordered list of options, each stored with the function id as key and the
 * display name as value.
 */
namespace RnD.Common.Model
{
    using System.Collections.Generic;

    public class DialogDTO
    {
        public string Title;

        public List<KeyValuePair<string, string>> Options = new List<KeyValuePair<string, string>>();

        public DialogDTO()
        {
        }

        public DialogDTO(string aTitle)
        {
            Title = aTitle;
        }

        public void Add(string aDisplayName, string aFunctionId)
        {
            // Add takes the display name first but stores the function id as Key, so Add("Copy",
            // "f1") yields Key f1 and Value Copy.
            KeyValuePair<string, string> pair = new KeyValuePair<string, string>(aFunctionId, aDisplayName);
            Options.Add(pair);
        }

        public void Clear()
        {
            Options.Clear();
        }
    }
}
