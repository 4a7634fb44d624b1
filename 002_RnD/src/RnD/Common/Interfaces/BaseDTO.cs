/*
 * Abstract base for DTOs that stores the concrete runtime type name at construction and hooks
 * deserialization. After an object is deserialized it validates its data, then rounds positions
 * when the object implements IHasPosition.
 */
namespace RnD.Common.Interfaces
{
    using LorriVio.Logger;
    using RnD.Common.ExtensionMethods;
    using RnD.Common.Model;
    using System.Runtime.Serialization;

    public abstract class BaseDTO : IBaseDTO
    {
        private readonly string mTypeName;
        private static readonly ILog Log = LogManager.GetLogger(typeof(BaseDTO));

        protected BaseDTO()
        {
            this.mTypeName = this.GetType().Name;
        }

        public string TypeName
        {
            get
            {
                return this.mTypeName;
            }
        }

        public virtual string GetIdentifier()
        {
            return string.Empty;
        }

        [OnDeserialized]
        private void OnPostDeserialization(StreamingContext aContext)
        {
            // A null context object also leads to validation, and only a context whose ToString is
            // exactly NoValidation skips it.
            if (aContext.Context == null || !"NoValidation".Equals(aContext.Context.ToString()))
            {
                this.ValidateData();
            }

            IHasPosition lPosition = this as IHasPosition;
            if (lPosition != null)
            {
                lPosition.RoundPositions();
            }
        }
    }
}
