/*
 * Holds the display settings for one action bar button: its icon, description, sort position, the
 * dropdown it may belong to and the conditions under which it is visible.
 */
using RnD.Common.Enums;
using System.Collections.Generic;

namespace RnD.Common.Model.ActionBarButtons
{
    public class ActionBarButtonMetadata
    {
        public string IconClass { get; set; }

        public string Description { get; set; }

        public int Position { get; set; }

        private List<ActionBarButtonVisibility> mIsVisibleWhen;
        /// <summary>
        /// The setter accepts null, so the empty list from the constructor lasts only until
        /// something assigns over it.
        /// </summary>
        public List<ActionBarButtonVisibility> IsVisibleWhen { get => mIsVisibleWhen; set => mIsVisibleWhen = value; }

        public string DropdownIdentifier { get; set; }

        public string DropdownIconClass { get; set; }

        public ActionBarButtonMetadata()
        {
            this.mIsVisibleWhen = new List<ActionBarButtonVisibility>();

            // Buttons default to position 0 with an empty visibility list rather than null.
            this.Position = 0;
        }
    }
}
