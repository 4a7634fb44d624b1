/*
 * Pairs required identifiers for SC, PG, PA, ME, their nodes and reanalysis with nullable SAVE_
 * counterparts and versions, plus CREATE_NEW text and a SaveType.
 */
using RnD.Common.Enums;

namespace RnD.Common.Interfaces
{
    public interface IOutputTarget
    {
        /// <summary>
        /// Every SAVE_ value is nullable and can be left unset, while the plain identifiers below
        /// are non-nullable decimals.
        /// </summary>
        decimal? SAVE_PG { get; set; }
        decimal? SAVE_PGNODE { get; set; }
        decimal? SAVE_PP_VERSION { get; set; }
        decimal? SAVE_PA { get; set; }
        decimal? SAVE_PANODE { get; set; }
        decimal? SAVE_PR_VERSION { get; set; }
        decimal? SAVE_ME { get; set; }
        decimal? SAVE_MENODE { get; set; }
        decimal? SAVE_MT_VERSION { get; set; }
        decimal? SAVE_IDNODE { get; set; }
        decimal? SAVE_REANALYSIS { get; set; }
        string CREATE_NEW { get; set; }
        SaveType SAVE_TP { get; set; }
        /// <summary>
        /// SC is the only plain identifier without a SAVE_ counterpart. SAVE_IDNODE and the three
        /// SAVE_ versions have no plain counterpart.
        /// </summary>
        decimal SC { get; set; }
        decimal PG { get; set; }
        decimal PGNODE { get; set; }
        decimal PA { get; set; }
        decimal PANODE { get; set; }
        decimal ME { get; set; }
        decimal MENODE { get; set; }
        decimal REANALYSIS { get; set; }
    }
}
