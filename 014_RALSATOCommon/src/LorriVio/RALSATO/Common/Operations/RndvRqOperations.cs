/*
 * Wraps the RnD business layer's request operations for the customization layer. It fetches a
 * request, creates one from a type ID or a type short description, and maps the result to a small
 * response. It also adds, updates and removes request attributes, and assigns or unassigns linked
 * objects. The attribute methods reach the advanced API through the factory's customization object
 * factory and load the request before changing it. The create and assignment methods call the
 * factory's Request service directly, and no state is kept between calls.
 */
using RALSATO.Common.Models;
using RALSATO.Common.Operations;
using RnD;
using RnD.API;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.Common;
using RnD.Common.Enums;
using RnD.Common.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Model;
using RnD.Model.EF;

namespace LorriVio.RALSATO.Common.Operations
{
    public class RndvRqOperations : EntityOperations
    {
        /// <summary>
        /// Unlike the attribute methods below, which use a direct cast, the "as" cast gives null
        /// instead of throwing when the factory is not an ICustomizationObjectFactory.
        /// </summary>
        public IRequest GetRequest(IEventAwareObjectFactory bof, decimal requestId)
        {
            var customizationObjectFactory = bof.GetCustomizationObjectFactory as ICustomizationObjectFactory;
            var api = customizationObjectFactory.AdvancedAPI;
            return api.Request.GetRequest(requestId);
        }

        public RequestFullDTO Create(IEventAwareObjectFactory bof, decimal requestTypeId, string newRqValue, string newRqDescription)
        {
            // Every request created here is created with revision index -1 and
            // RqCreateSc.RaiseError; the three trailing nulls leave the remaining arguments of
            // CreateRequest unset.
            const int revisionIndex = -1;

            var value = bof.Request.CreateRequest(
                requestTypeId, revisionIndex, RqCreateSc.RaiseError, newRqValue,
                newRqDescription, null, null, null);

            return value;
        }

        public RequestFullDTO Create(IEventAwareObjectFactory bof, string requestTypeShortDescription, string newRqValue, string newRqDescription)
        {
            // The active request type is looked up by its short description and the Value of that
            // result is handed to the ID overload, so both overloads end in the same CreateRequest
            // call.
            var requestTypeIdResult = bof.RequestTemplate.GetActiveRequestIdByItsShortDescription(requestTypeShortDescription);
            return Create(bof, requestTypeIdResult.Value, newRqValue, newRqDescription);
        }

        public RequestResponse GetRequestResponse(RequestFullDTO request)
        {
            // ID.Value needs the request ID to be set; RQ_VALUE takes the short description,
            // whereas the sample response uses the code mask.
            var response = new RequestResponse()
            {
                RQ = request.ID.Value,
                RQ_VALUE = request.ShortDescription
            };

            return response;
        }

        public NewAttributeResult AddAttributeToRequest(IEventAwareObjectFactory uow, decimal requestId,  NewAttribute newAttribute)
        {
            var customizationObjectFactory = (ICustomizationObjectFactory)uow.GetCustomizationObjectFactory;
            var api = customizationObjectFactory.AdvancedAPI;
           
            // The request is loaded first because AssignAttribute works on the loaded object and
            // the new entry is then looked up in its Attributes list.
            var request = api.Request.GetRequest(requestId);
            var attrHeader = uow.Attribute.GetActiveHeader(newAttribute.SHORT_DESC);
            
            // The wrapper ties the active header to this request; its Sequence is read only after
            // AssignAttribute has run.
            var customAttribute = new RnD.Model.Attribute<RndvRqAu>(attrHeader, customizationObjectFactory.API, request);
            api.Request.AssignAttribute(request,customAttribute);

            // The value is written to the entry in the request's own list, not to the wrapper, so
            // the response reports that entry's sequence, value and short description.
            var attribute = request.Attributes.FirstOrDefault(x => x.Sequence == customAttribute.Sequence.Value);
            attribute.Value = newAttribute.VALUE;

            var response = new NewAttributeResult()
            {
                AUSEQ = attribute.Sequence.Value,
                VALUE = attribute.Value,
                SHORT_DESC = attribute.ShortDescription,
            };

            return response;
        }
      

        public bool UpdateRequestAttribute(IEventAwareObjectFactory uow, decimal requestId, AttributeValue attribute)
        {
            var customizationObjectFactory = (ICustomizationObjectFactory)uow.GetCustomizationObjectFactory;
            var api = customizationObjectFactory.AdvancedAPI;

            var request = api.Request.GetRequest(requestId);

            // Both Sequence and ParentId must have values; for example AUSEQ 3 on request 1200
            // matches only an attribute with Sequence 3 and ParentId 1200.
            var attributeToUpdate = request.Attributes.FirstOrDefault(a => a.Sequence.HasValue && a.Sequence.Value == attribute.AUSEQ && a.ParentId.HasValue && a.ParentId.Value == requestId);
       
            if (attributeToUpdate == null)
            {
                return false;

            }

            // The change is only a property assignment on the loaded attribute; no API call
            // follows in this method.
            attributeToUpdate.Value = attribute.VALUE;

            return true;
        }

        public bool RemoveRequestAttribute(IEventAwareObjectFactory uow, decimal requestId, AttributeToRemove attribute)
        {
            var customizationObjectFactory = (ICustomizationObjectFactory)uow.GetCustomizationObjectFactory;
            var api = customizationObjectFactory.AdvancedAPI;

            var request = api.Request.GetRequest(requestId);
            // Uses the same sequence-and-parent match as the update method; false means no
            // attribute with that sequence belongs to this request.
            var attributeToDelete = request.Attributes.FirstOrDefault(a => a.Sequence.HasValue && a.Sequence.Value == attribute.AUSEQ && a.ParentId.HasValue && a.ParentId.Value == requestId);
            
            if (attributeToDelete == null)
            {
                return false;
            }

            // Unlike the update method, removal goes through the request API with both the loaded
            // request and the matched entry.
            api.Request.RemoveAttribute(request,attributeToDelete);

            return true;
        }

        /// <summary>
        /// Only documents, integrated software, requests, samples and specifications can be assigned. Any other type
        /// throws. The version defaults to 0 when none is given.
        /// </summary>
        public AssignObjectsResultDTO AssignObjectToRequest(IEventAwareObjectFactory bof, decimal rq,
            ObjectType objType, decimal objIdToAssign, decimal objVersionToAssign = 0)
        {
            // A single key is sent, so each call assigns exactly one object.
            var genericDtoKeys = new List<GenericDTOKeys>
            {
                new GenericDTOKeys()
                {
                    ID = objIdToAssign,
                    Version = objVersionToAssign
                }
            };

            switch (objType)
            {
                case ObjectType.Document:
                case ObjectType.IntegratedSoftware:
                case ObjectType.Request:
                case ObjectType.Sample:
                case ObjectType.Specification:
                    // All five allowed types share this call, and the type is forwarded unchanged
                    // together with the key list.
                    return bof.Request.AssignObjectToRequest(rq, objType, genericDtoKeys);
                default:
                    throw new NotImplementedException();
            }

        }

        public AssignObjectsResultDTO AssignPhantomSpecification(IEventAwareObjectFactory bof, decimal rq, decimal objIdToAssign)
        {
            var genericDtoKeys = new List<GenericDTOKeys>
            {
                new GenericDTOKeys()
                {
                    // Only the ID is set here, so Version keeps whatever default GenericDTOKeys
                    // gives it.
                    ID= objIdToAssign
                }
            };

            return bof.Request.AssignPhantomObjectToRequest(rq,ObjectType.Specification,genericDtoKeys);
        }

        /// <summary>
        /// Documents, software, requests and samples are removed by ID, and the version is ignored for them.
        /// Specifications also need the version. Any other type throws.
        /// </summary>
        public void UnassignObjectFromRequest(IEventAwareObjectFactory bof, decimal rq, ObjectType objType,
            decimal objIdToUnassign, decimal objVersionToUnassign = 0)
        {
            switch (objType)
            {
                case ObjectType.Document:
                case ObjectType.IntegratedSoftware:
                case ObjectType.Request:
                case ObjectType.Sample:
                    // An empty string is passed as the last argument, both here and in the
                    // specification call.
                    bof.Request.RemoveAssignedObject(rq, objType, objIdToUnassign, string.Empty);
                    break;
                case ObjectType.Specification:
                    // For example, specification 55 version 2 on request rq is removed as (rq, 55,
                    // 2, "").
                    bof.Request.RemoveAssignedSpecification(rq, objIdToUnassign, objVersionToUnassign, string.Empty);
                    break;
                default:
                    throw new NotImplementedException();
            }
        }
    }
}
