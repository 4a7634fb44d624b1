using RnD.Common;
using System.Diagnostics.CodeAnalysis;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Contains the definition of the generic instance of an IAttributeEntity.
    /// </summary>
    /// <typeparam name="T">The navigation property</typeparam>
    public interface IHasAttributeEntity<T> : IAttributeEntity where T : IEntity
    {
        /// <summary>
        /// Navigation property to the attribute definition identified by AU and AU_VERSION.
        /// </summary>
        T RndvAu { get; set; }
    }

    /// <summary>
    /// Contains the definition of the generic instance of an IAttributeEntity that contains the internal navigation property, This instance validates only for RnD Suite internal attribute structures
    /// </summary>
    /// <typeparam name="T">The navigation property</typeparam>
    public interface IHasInternalAttributeEntity<T> : IHasAttributeEntity<T> where T : IEntity
    {
        /// <summary>
        /// Second navigation property, separate from RndvAu, for suite-internal attribute
        /// structures.
        /// </summary>
        T InternalRndvAu { get; set; }
    }

    /// <summary>
    /// Provides a common instance for Root AU data
    /// </summary>
    public interface IAttributeEntity : IAttributeEntityWithoutRootId
    {
        /// <summary>
        /// Adds the root parent identifier on top of the rootless attribute contract.
        /// </summary>
        decimal ROOT_PARENT_ID { get; set; }
    }

    /// <summary>
    /// Attribute value row; AUSEQ orders several values of the same attribute.
    /// </summary>
    public interface IAttributeEntityWithoutRootId : IEntity, IAttributeEntityBase
    {
        decimal AUSEQ { get; set; }
        string VALUE { get; set; }
    }

    /// <summary>
    /// Minimal attribute reference: the attribute identifier plus its version.
    /// </summary>
    public interface IAttributeEntityBase
    {
        decimal AU { get; set; }
        decimal AU_VERSION { get; set; }
    }

    /// <summary>
    /// Contains the definition of the generic instance of an IAttributeEntity.
    /// </summary>
    /// <typeparam name="T">The navigation property</typeparam>
    public interface IHasAttributeEntityWithoutRootId<T> : IAttributeEntityWithoutRootId where T : IEntity
    {
        /// <summary>
        /// Rootless counterpart of IHasAttributeEntity, for attribute rows without ROOT_PARENT_ID.
        /// </summary>
        T RndvAu { get; set; }
    }

    /// <summary>
    /// Contains the definition of the generic instance of an IAttributeEntity that contains the internal navigation property, This instance validates only for RnD Suite internal attribute structures
    /// </summary>
    /// <typeparam name="T">The navigation property</typeparam>
    public interface IHasInternalAttributeEntityWithoutRootId<T> : IHasAttributeEntityWithoutRootId<T> where T : IEntity
    {
        /// <summary>
        /// Internal navigation property for the rootless attribute variant.
        /// </summary>
        T InternalRndvAu { get; set; }
    }
}
