namespace RnD.Common.Model
{
    using System;

    public class IntegrationResponseObject : IntegrationObject
    {
        public string Envelope;

        /// <summary>
        /// This is to send back response from the database.
        /// {OPTIONAL}
        /// </summary>
        public virtual string ResponseType { get; set; } = "Default";

        /// <summary>
        /// The parameterless form sets a null IP and a fresh random ID.
        /// </summary>
        public IntegrationResponseObject() : base(null, Guid.NewGuid())
        {
        }

        public IntegrationResponseObject(string aEnvelope, string aIp, Guid aId) : base(aIp, aId)
        {
            this.Envelope = aEnvelope;
        }
    }
}
