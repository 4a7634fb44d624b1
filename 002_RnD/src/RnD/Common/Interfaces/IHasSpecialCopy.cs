using System.Collections.Generic;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Contract for objects which support special copy operations
    /// that require storing and removing certain entity data before and after copy
    /// </summary>
    public interface IHasSpecialCopy
    {
        /// <summary>
        /// Clears the entity data before copy and stores it
        /// </summary>
        Dictionary<string,object> ClearDataBeforeCopy();
        /// <summary>
        /// Restores the entity data after copy
        /// </summary>
        void RestoreDataAfterCopy(Dictionary<string,object> aData);
    }

}
