/*
 * Edits a price: the inherited base fields plus detail rows to add, to remove by SEQ and to
 * update.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;

namespace RALSATO.Common.Models
{
    public class UpdatePriceArguments : PriceBaseArguments
    {
        /// <summary>
        /// Each of the three lists starts empty, so an omitted set enumerates as nothing.
        /// </summary>
        public IEnumerable<PriceDetailArgument> DetailsToAdd { get; set; } = new List<PriceDetailArgument>();
        public IEnumerable<PriceDetailIdetifierArgument> DetailsToRemove { get; set; } = new List<PriceDetailIdetifierArgument>();
        public IEnumerable<PriceDetailArgument> DetailsToUpdate { get; set; } = new List<PriceDetailArgument>();

    }
}
