/*
 * One entry in a workspace dropdown, identified by a decimal ID, with long and short display texts
 * and a selected flag; every constructor sets the ID, and only the (decimal, bool) form sets
 * Selected.
 */
namespace RnD.Common.Model
{
    public class WorkspaceDropdownObjectDTO
    {
        public string Description;
        public string ShortDescription;
        public decimal ID;
        public bool Selected;

        public WorkspaceDropdownObjectDTO(string aDescription, string aShortDescription, decimal aID)
        {
            this.Description = aDescription;
            this.ShortDescription = aShortDescription;
            this.ID = aID;
        }

        /// <summary>
        /// Leaves Description and ShortDescription null, and Selected false.
        /// </summary>
        public WorkspaceDropdownObjectDTO(decimal iD)
        {
            this.ID = iD;
        }

        /// <summary>
        /// Chains to the ID-only constructor, so both descriptions stay null here.
        /// </summary>
        public WorkspaceDropdownObjectDTO(decimal aID, bool aSelected) : this(aID)
        {
            this.Selected = aSelected;
        }
    }
}
