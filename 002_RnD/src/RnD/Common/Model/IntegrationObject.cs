/*
 * Integration request data keyed by a Guid, where the constructor sets only ID and IP and leaves
 * the database and custom function fields null.
 */
using System;

namespace RnD.Common.Model
{
    public class IntegrationObject
    {
        public Guid ID;
        public string DatabaseName;
        public string CustomFunctionName;
        public string CustomFunctionInformation;
        public string IP;

        public IntegrationObject(string aIp, Guid aId)
        {
            this.ID = aId;
            this.IP = aIp;
        }
    }
}
