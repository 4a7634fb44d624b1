/*
 * Minimal contract for data transfer objects: each exposes a read-only type name.
 */
using System;
using System.Dynamic;

namespace RnD.Common.Interfaces
{
    [CLSCompliant(true)]
    public interface IBaseDTO
    {
        string TypeName { get; }
    }
}
