/*
 * Owner of a spreadsheet, holding link entities, each typed to the sheet entity it connects.
 */
using System.Collections.Generic;

namespace RnD.Common.Interfaces
{
    public interface IHasSpreadSheet<TSsEnt, TSsLink> where TSsEnt : ISpreadSheetEntity where TSsLink : ISpreadSheetEntityLink<TSsEnt>
    {
        ICollection<TSsLink> SpreadSheet { get; set; }
    }
}
