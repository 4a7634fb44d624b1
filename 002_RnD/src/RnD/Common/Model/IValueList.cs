/*
 * Value list holding the selected item and a multilingual flag.
 */
namespace RnD.Common.Model
{
    public interface IValueList
    {
        bool IsMultiLang { get; set; }
        IValueListItem SelectedValue { get; set; }
    }
}
