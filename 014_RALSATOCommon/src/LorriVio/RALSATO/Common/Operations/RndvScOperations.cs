/*
 * Gives the sample counterpart of the request operations: fetching a sample, creating one from a
 * type ID or a type short description, and mapping it to a SampleResponse. It also adds, removes
 * and updates sample attributes. The attribute methods go through the advanced API reached via the
 * customization object factory, while the create methods call the factory's Sample service
 * directly. No state is kept between calls.
 */
using RALSATO.Common.Models;
using RALSATO.Common.Operations;
using RALSATO.Models;
using RnD;
using RnD.API;
using RnD.Attributes;
using RnD.BusinessLayer.Interfaces.Factory;
using RnD.BusinessLayer.Interfaces.Model;
using RnD.Common;
using RnD.Common.Enums;
using RnD.Common.Interfaces;
using RnD.Model;
using RnD.Model.EF;
using System;
using System.Linq;

namespace LorriVio.RALSATO.Common.Operations
{
    public class RndvScOperations : EntityOperations
    {
        public ISample GetSample(IEventAwareObjectFactory bof, decimal sampleId)
        {
            var customizationObjectFactory = bof.GetCustomizationObjectFactory as ICustomizationObjectFactory;
            var api = customizationObjectFactory.AdvancedAPI;
            return api.Sample.GetSample(sampleId);
        }

        public SampleFullDTO Create(IEventAwareObjectFactory bof, decimal sampleTypeId, string newScValue, string newScDescription)
        {
            // Every sample created here uses revision -1 and ScCreatePg.RaiseError.
            const int revision = -1;
            var value = bof.Sample.Create(sampleTypeId, revision, ScCreatePg.RaiseError, newScValue,
                                                   newScDescription);

            return value;
        }

        public SampleFullDTO Create(IEventAwareObjectFactory bof, string sampleTypeShortDesc, string newScValue, string newScDescription)
        {
            const int revision = -1;
            // After the type ID is resolved, Sample.Create is called directly with the same
            // arguments as the ID overload rather than delegating to it.
            var sampleTypeId = bof.SampleType.GetSampleTypeIdByShortDescription(sampleTypeShortDesc);
            return bof.Sample.Create(sampleTypeId, revision, ScCreatePg.RaiseError, newScValue,newScDescription);
        }

        public SampleResponse GetSampleResponse(SampleFullDTO sample)
        {
            // ID.Value needs the sample ID to be set; SC_VALUE comes from CodeMask.
            var sampleResponse = new SampleResponse()
            {
                SC = sample.ID.Value,
                SC_VALUE = sample.CodeMask
            };

            return sampleResponse;
        }

        public NewAttributeResult AddAttributeToSample(IEventAwareObjectFactory uow, decimal SC, NewAttribute newAttribute)
        {
            var customizationObjectFactory = (ICustomizationObjectFactory)uow.GetCustomizationObjectFactory;

            var customApi = customizationObjectFactory.API;
            var api = customizationObjectFactory.AdvancedAPI;
            var sample = api.Sample.GetSample(SC);
            var attrHeader = uow.Attribute.GetActiveHeader(newAttribute.SHORT_DESC);
            // The wrapper is built with the customization API (customApi), while the assignment
            // below goes through the advanced API.
            var customAttribute = new RnD.Model.Attribute<RndvScAu>(attrHeader, customApi, sample);
            
            api.Sample.AssignAttribute(sample, customAttribute);

            // The entry is found by the wrapper's sequence after AssignAttribute, and the value is
            // set on that entry in the sample's list.
            var attribute = sample.Attributes.FirstOrDefault(x => x.Sequence == customAttribute.Sequence.Value);
            attribute.Value = newAttribute.VALUE;

            var response = new NewAttributeResult()
            {
                AUSEQ = attribute.Sequence.Value,
                VALUE = attribute.Value,
                SHORT_DESC = attribute.ShortDescription
            };

            return response;
        }

        public bool RemoveSampleAttribute(IEventAwareObjectFactory uow, decimal SC, AttributeToRemove attribute)
        {
            var customizationObjectFactory = (ICustomizationObjectFactory)uow.GetCustomizationObjectFactory;
            
            var api = customizationObjectFactory.AdvancedAPI;
            var sample = api.Sample.GetSample(SC);

            // The attribute must have a sequence equal to AUSEQ and a parent ID equal to SC,
            // otherwise false is returned and nothing is removed.
            var attributeToDelete = sample.Attributes.FirstOrDefault(a => a.Sequence.HasValue && a.Sequence.Value == attribute.AUSEQ && a.ParentId.HasValue && a.ParentId.Value == SC);

            if (attributeToDelete == null)
            {
                return false;
            }

            api.Sample.RemoveAttribute(sample,attributeToDelete);

            return true;
        }

        public bool UpdateSampleAttribute(IEventAwareObjectFactory uow, decimal SC, AttributeValue attribute)
        {
            var customizationObjectFactory = (ICustomizationObjectFactory)uow.GetCustomizationObjectFactory;
            var api = customizationObjectFactory.AdvancedAPI;

            var sample = api.Sample.GetSample(SC);

            var attributeToUpdate = sample.Attributes.FirstOrDefault(a => a.Sequence.HasValue && a.Sequence.Value == attribute.AUSEQ && a.ParentId.HasValue && a.ParentId.Value == SC);

            if (attributeToUpdate == null)
            {
                return false;
            }

            // Only the loaded attribute's Value is set; no API call follows in this method.
            attributeToUpdate.Value = attribute.VALUE;

            return true;
        }
    }
}
