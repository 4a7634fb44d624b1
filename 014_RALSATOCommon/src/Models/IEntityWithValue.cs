/*
 * Pairs a nullable double VALUE_F with a string VALUE_S; three sample argument classes implement
 * it.
 */
using System.ComponentModel.DataAnnotations;
using RALSATO.Common.Attributes;

namespace RALSATO.Common.Models
{
    public interface IEntityWithValue
    {
        double? VALUE_F { get; set; }
        string VALUE_S { get; set; }
    }
}
