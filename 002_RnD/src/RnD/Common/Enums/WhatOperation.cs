namespace RnD.Common.Enums
{
    /// <summary>
    /// Change operation recorded for an entity; members have no explicit values, so reordering
    /// changes their underlying numbers.
    /// </summary>
    public enum WhatOperation
    {
        Add,
        Delete,
        Update,
        Moved,
        /// <summary>
        /// The entity was removed, as is in the old position it was part of another list
        /// </summary>
        MovedAndRemoved,
        /// <summary>
        /// When you move entity from one position to another and the old parent is deleted this will be set as what for this entity
        /// </summary>
        AddAndRemoved,
        MoveAndUpdate,
        Copy,
        ChangeSequence,
        None
    }
}
