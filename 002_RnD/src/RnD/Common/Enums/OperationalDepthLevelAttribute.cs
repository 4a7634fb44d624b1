using RnD.Common.Attributes;
using System;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Represents depth level of objects in operational tab 
    /// and their level of parferability in operational tree
    /// </summary>
    public class OperationalDepthLevelAttribute : Attribute, IDepthLevelAttribute
    {
        /// <summary>
        /// Hierarchy of object in operational tree
        /// </summary>
        public int AsossiciationHierarhchy { get; set; }

        /// <summary>
        /// Preferabilty of object to be final binding.
        /// </summary>
        public int ObjectHierarchy { get; set; }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="aObjectHierarchy">Hierarchy of object</param>
        /// <param name="aAsossiciationHierarhchy">assossiaction hierarhcy or foldering hierarchy inside parent object</param>
        public OperationalDepthLevelAttribute(int aObjectHierarchy, int aAsossiciationHierarhchy)
        {
            ObjectHierarchy = aObjectHierarchy;
            AsossiciationHierarhchy = aAsossiciationHierarhchy;
        }
    }
}
