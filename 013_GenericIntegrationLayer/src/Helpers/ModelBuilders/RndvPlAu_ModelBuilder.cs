/*
 * Configures RndvPlAu for the OData model with a three-part key and the RndvPlAu entity set. It
 * hides the raw VALUE and exposes VALUE_MAIN and VALUE_COMPUTED under client-facing names.
 * Navigation and history fields are removed from the model.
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
    public class RndvPlAu_ModelBuilder : ModelBuilderBase<RndvPlAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPlAu> typeConfig)
        {

            // Successive HasKey calls add to the key rather than replace it, so the key is
            // composite (PL, AU, AUSEQ) and an address needs all three values.
            typeConfig.HasKey(x => x.PL);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvPlAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPlAu>("RndvPlAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPlAu> typeConfig)
        {
            // Once VALUE is ignored, VALUE_MAIN can take over its name, while VALUE_COMPUTED is
            // published as VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            typeConfig.Ignore(x => x.RndvPlAuLang);
            typeConfig.Ignore(x => x.RndvPl);
            typeConfig.Ignore(x => x.EnableHistory);

            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.WHY);
        }
    }
}
