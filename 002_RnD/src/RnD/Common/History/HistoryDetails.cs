/*
 * Holds one history snapshot for a tenant at a timestamp, splitting its entity records into
 * changed and unchanged lists that the constructor always creates empty.
 */
namespace RnD.Common.History
{
    using System;
    using System.Collections.Generic;

    public class HistoryDetails
    {
        public string TenantId;

        public DateTimeOffset TimeStamp;

        public readonly List<HistoryEntityDetails> ChangedEntities;

        public readonly List<HistoryEntityDetails> UnchangedEntities;

        public HistoryDetails()
        {
            this.ChangedEntities = new List<HistoryEntityDetails>();
            this.UnchangedEntities = new List<HistoryEntityDetails>();
        }
    }
}
