/*
 * Collects error texts from an assignment, and HasErrors becomes true as soon as Errors, which
 * starts empty, holds any entry.
 */
namespace RnD.Common.Interfaces
{
    using System.Collections.Generic;
    using System.Linq;

    public class AssignObjectsResultDTO
    {
        public List<string> Errors = new List<string>();

        public bool HasErrors
        {
            get
            {
                return this.Errors.Any();
            }
        }
    }
}
