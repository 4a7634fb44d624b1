/*
 * Serializable pairing of an access right type with an access right value.
 */
namespace RnD.Common.Model
{
    using RnD.Common.Enums;
    using System;

    [Serializable]
    public class EntityAccessRightDTO
    {
        public AccessRightType AccessRightType;

        public AccessRight AccessRight;
    }
}
