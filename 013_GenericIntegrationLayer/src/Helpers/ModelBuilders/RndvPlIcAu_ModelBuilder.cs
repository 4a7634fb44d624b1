/*
 * Configures RndvPlIcAu for the OData model under the RndvPlIcAu entity set, with a five-part
 * composite key. The raw VALUE is hidden behind renamed VALUE_MAIN and VALUE_COMPUTED properties,
 * and navigation and history fields are dropped. RndvPlIc_ModelBuilder builds it as a related
 * entity.
 */
using Microsoft.AspNet.OData.Builder;
using Microsoft.AspNet.OData;
using System.Web;
using System.Web.Http;
using System.Net.Http;
using System.Net.Http.Formatting;
using RnD.Common.Enums;
using RnD.Model.EF;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using LorriVio.Logger;
using RnD.Common;
using RALSATO.Common.Models;
using Microsoft.OData.Edm;
using RnD.BusinessLayer.Interfaces;
using Ninject;
using System.Xml.XPath;
using System.Security.Principal;
using System.Security.AccessControl;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPlIcAu_ModelBuilder : ModelBuilderBase<RndvPlIcAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPlIcAu> typeConfig)
        {

            // The five HasKey calls build one composite key; it extends the RndvPlIc key (PL, IC,
            // ICNODE) with the AU and AUSEQ pair.
            typeConfig.HasKey(x => x.PL);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvPlIcAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPlIcAu>("RndvPlIcAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPlIcAu> typeConfig)
        {
            // The original VALUE is ignored so that VALUE_MAIN can be published under that name,
            // with VALUE_COMPUTED appearing as VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            // With both navigation properties removed, neither the parent RndvPlIc nor the
            // language rows can be reached with $expand from this entity.
            typeConfig.Ignore(x => x.RndvPlIc);
            typeConfig.Ignore(x => x.RndvPlIcAuLang);
            typeConfig.Ignore(x => x.EnableHistory);

            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.WHY);
        }

       
    }
}
