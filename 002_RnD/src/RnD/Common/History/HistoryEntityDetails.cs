namespace RnD.Common.History
{
    using System.Collections.Generic;

    public class HistoryEntityDetails
    {
        /// <summary>
        /// Stored as strings; State is one of the listed words, not an enum.
        /// </summary>
        public string ObjectType;

        /// <summary>
        /// Which of our business objects?
        /// (6 = Material, 2 = Bill of Materials usage...)
        /// </summary>
        public string Collection;

        public string TimeStamp;

        public string Key;

        /// <summary>
        /// Added / Updated / Deleted / Unchanged
        /// </summary>
        public string State;

        /// <summary>
        /// Who was performing the changes
        /// </summary>
        public decimal Who;

        public string WhoDescription;

        public Dictionary<string, object> CurrentValues;

        public Dictionary<string, object> OriginalValues;

        /// <summary>
        /// Both value maps start empty, not null.
        /// </summary>
        public HistoryEntityDetails()
        {
            this.CurrentValues = new Dictionary<string, object>();
            this.OriginalValues = new Dictionary<string, object>();
        }
    }
}
