/*
 * Action bar button result: a MessageInformation with an added Refresh flag.
 */
using RnD.Common.Model;

namespace RnD.Common.Model.ActionBarButtons
{
    public class ActionBarButtonResult : MessageInformation
    {
        public bool Refresh;
    }
}
