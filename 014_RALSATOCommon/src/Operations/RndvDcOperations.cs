using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using RALSATO.Common.Models;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;

namespace RALSATO.Common.Operations
{
    public class RndvDcOperations : RALSATO.Common.Operations.EntityOperations
    {


        /// <summary>
        /// Gets the document header.
        /// </summary>
        /// <param name="bof">The object factory.</param>
        /// <param name="entityId">The entity id.</param>
        /// <param name="entityVersion">The entity version.</param>
        /// <returns>
        /// The document header
        /// </returns>
        public DocumentHeaderDTO GetDocument(IEventAwareObjectFactory bof, decimal entityId, decimal entityVersion)
        {
            // Returns whatever the header lookup gives, including null, which callers must handle.
            return bof.Document.GetHeader(entityId, entityVersion);
        }


        /// <summary>
        /// Adds the document attribute.
        /// </summary>
        /// <param name="uow">The Object factory.</param>
        /// <param name="DC">The document id.</param>
        /// <param name="VERSION">The document version.</param>
        /// <param name="newAttribute">The attribute.</param>
        /// <returns>The result.</returns>
        public NewAttributeResult AddDocumentAttribute(IEventAwareObjectFactory uow, decimal DC, decimal VERSION, NewAttribute newAttribute)
        {


            // The attribute is looked up by short description among active headers, then bound to
            // this document version before it is assigned.
            var att = uow.Attribute.GetActiveHeader(newAttribute.SHORT_DESC);
            att.Value = newAttribute.VALUE;
            att.ParentId = DC;
            att.ParentVersion = VERSION;
            var result = uow.DocumentAttributes.AssignAttribute(att);

            // Sequence.Value throws if the assigned attribute comes back without a sequence.
            return new NewAttributeResult
            {
                AUSEQ = result.Sequence.Value,
                VALUE = result.Value,
                SHORT_DESC = result.ShortDescription
            };
        }

        /// <summary>
        /// Updates the document attribute.
        /// </summary>
        /// <param name="uow">The uow.</param>
        /// <param name="DC">The document id.</param>
        /// <param name="VERSION">The document version.</param>
        /// <param name="attribute">The attribute.</param>
        /// <returns>True if updated successfully.</returns>
        public bool UpdateDocumentAttribute(IEventAwareObjectFactory uow, decimal DC, decimal VERSION, AttributeValue attribute)
        {
            // Matches on the attribute's sequence number within this document version; headers
            // without a sequence are skipped. If two share a sequence, only the first is changed.
            var att = uow.DocumentAttributes.GetHeaders(DC, VERSION).FirstOrDefault(au => au.Sequence != null && au.Sequence.Value == attribute.AUSEQ);
            if (att == null)
            {
                // False means no attribute with that sequence exists on this document version, and
                // nothing was written.
                return false;
            }
            att.Value = attribute.VALUE;
            uow.DocumentAttributes.UpdateAttribute(att);
            return true;
        }


        /// <summary>
        /// Removes the document attribute.
        /// </summary>
        /// <param name="uow">The uow.</param>
        /// <param name="DC">The document id.</param>
        /// <param name="VERSION">The document version.</param>
        /// <param name="attribute">The attribute.</param>
        /// <returns>True if deleted successfully.</returns>
        public bool RemoveDocumentAttribute(IEventAwareObjectFactory uow, decimal DC, decimal VERSION, AttributeToRemove attribute)
        {

            
            // Uses the same sequence match as the update, so only the first matching attribute is
            // deleted.
            var att = uow.DocumentAttributes.GetHeaders(DC, VERSION).FirstOrDefault(au => au.Sequence != null && au.Sequence.Value == attribute.AUSEQ);
            if (att == null)
            {
                return false;
            }
            uow.DocumentAttributes.DeleteAttribute(att);
            return true;
        }

        public IEnumerable<DocumentHeaderDTO> GetDocumentHeadersWithEssentialData(IEventAwareObjectFactory uow, List<DocumentArguments> documents)
        {
            List<DocumentHeaderDTO> documentHeaders = new List<DocumentHeaderDTO> ();
            foreach(var document in documents)
            {
                // Reads the header at the VERSION the caller passed; document.VERSION is also
                // the Version copied into the result below.
                var header = this.GetDocument(uow, document.DC, document.VERSION);
                if (header != null)
                {
                    // Only ID, the requested version and ShortDescription are filled; every other
                    // header field is left at its default. Documents whose header lookup returns
                    // null are dropped, so the result can be shorter than the input list.
                    documentHeaders.Add(new DocumentHeaderDTO
                    {
                        ID = header.ID,
                        Version = document.VERSION,
                        ShortDescription=header.ShortDescription
                    });
                }
            }
            return documentHeaders;
        }

    }



}
