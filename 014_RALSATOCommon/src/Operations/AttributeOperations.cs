/*
 * Builds and edits in-memory lists of attribute DTOs. The first method turns each requested
 * attribute into a DTO taken from the active header for its short description, with the given
 * value set. The second copies new values into DTOs already in a list, matched by sequence.
 * Neither method writes anything back through the API.
 */
using RALSATO.Common.Operations;
using RnD.BusinessLayer.Interfaces.Factory;
using System;
using System.Collections.Generic;
using System.Linq;
using RALSATO.Common.Models;
using RnD.BusinessLayer.Interfaces.Model;

namespace RALSATO.Common.Operations
{
    public class AttributeOperations
    {
        public List<AttributeDTO> GetAddedAttributes(IEventAwareObjectFactory uow, List<NewAttribute> argument)
        {
            var attributeList = new List<AttributeDTO>();

            // The result has one DTO per input in input order; a null argument list throws when
            // the loop starts.
            foreach (var attribute in argument)
            {
                var dto = uow.Attribute.GetActiveHeader(attribute.SHORT_DESC);
                dto.Value = attribute.VALUE;

                attributeList.Add(dto);
            }

            return attributeList;
        }

        public void UpdateAttributes(List<AttributeDTO> attributeList, List<AttributeValue> attributesToUpdate)
        {
            // A null update list leaves the DTOs unchanged.
            if (attributesToUpdate != null)
            {
                foreach (var attribute in attributesToUpdate)
                {
                    var dto = attributeList.FirstOrDefault(x => x.Sequence == attribute.AUSEQ);

                    if (dto == null)
                    {
                        // Updates applied earlier in the loop stay applied when a later sequence
                        // is missing.
                        throw new Exception(string.Format("Attribute with sequence {0} does not exist.", attribute.AUSEQ));
                    }

                    // OriginalValue and Value are both set to the new value.
                    dto.OriginalValue = attribute.VALUE;
                    dto.Value = attribute.VALUE;
                }
            }
        }
    }
}
