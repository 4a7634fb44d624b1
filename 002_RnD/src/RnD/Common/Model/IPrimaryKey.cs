/*
 * Pairs a key's name with its value, typed as object.
 */
using System;

namespace RnD.Common.Model
{
    public interface IPrimaryKey
    {
        string Name { get; set; }
        Object Value { get; set; }
    }
}
