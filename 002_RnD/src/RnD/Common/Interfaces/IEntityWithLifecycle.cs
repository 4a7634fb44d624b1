/*
 * Deactivatable entity that can follow a lifecycle. LC, LC_VERSION and SS are nullable, so an
 * entity may have none.
 */
using RnD.Common.Enums;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace RnD.Common.Interfaces
{
    public interface IEntityWithLifecycle : IDeactivatableEntity
    {
        decimal? LC { get; set; }
        decimal? LC_VERSION { get; set; }
        decimal? SS { get; set; }
        AllowModify ALLOW_MODIFY { get; set; }
        /// <summary>
        /// Getter only: callers can change the list's contents but cannot replace the list.
        /// </summary>
        List<decimal?> LifeCycleEvaluationPath { get; }
    }
}
