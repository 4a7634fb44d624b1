/*
 * Shapes RndvPlIc entities in the OData model, keyed by PL, IC and ICNODE and exposed as the
 * RndvPlIc entity set. Most of the setup swaps raw columns for companion properties. Several
 * fields are published through _STR forms, and text fields through _MAIN and _COMPUTED forms. It
 * then registers the RndvPlIcAu and RndvPlIi builders into the same builder, so those entities
 * share this model.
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
    public class RndvPlIc_ModelBuilder : ModelBuilderBase<RndvPlIc>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPlIc> typeConfig)
        {

            // These three HasKey calls form a composite key; RndvPlIcAu reuses the same three
            // properties as the first part of its own key.
            typeConfig.HasKey(x => x.PL);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
        }

        protected override EntitySetConfiguration<RndvPlIc> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPlIc>("RndvPlIc");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPlIc> typeConfig)
        {
            // Each pair ignores the source property before renaming its _STR companion to that
            // name, so the model never holds two properties with the same name. For example,
            // IS_PROTECTED_STR is what clients read and filter as IS_PROTECTED.
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";
            typeConfig.Ignore(x => x.HIDDEN);
            typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";

            typeConfig.Ignore(x => x.MANUALLY_ADDED);
            typeConfig.Property(x => x.MANUALLY_ADDED_STR).Name = "MANUALLY_ADDED";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";
            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";
            // Text fields follow a three-way split: the raw column is hidden, _MAIN takes the
            // plain name and _COMPUTED appears with a _TRANSLATED suffix, giving DESCRIPTION and
            // DESCRIPTION_TRANSLATED, for example.
            typeConfig.Ignore(x => x.IC_SHORT_DESC);
            typeConfig.Property(x => x.IC_SHORT_DESC_MAIN).Name = "IC_SHORT_DESC";
            typeConfig.Property(x => x.IC_SHORT_DESC_COMPUTED).Name = "IC_SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";
            // Navigation properties are left out, so none of these related types can be expanded
            // through RndvPlIc.
            typeConfig.Ignore(x => x.RndvPlIcAc);
            typeConfig.Ignore(x => x.RndvSs);
            typeConfig.Ignore(x => x.RndvPlIcLang);
            typeConfig.Ignore(x => x.RndvLc);
            typeConfig.Ignore(x => x.RndvPl);
            typeConfig.Ignore(x => x.EnableHistory);

            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.NodeNumber);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {

            // Passing the same builder places RndvPlIcAu and RndvPlIi in the same EDM model as
            // RndvPlIc.
            new RndvPlIcAu_ModelBuilder().BuildModel(builder);
            new RndvPlIi_ModelBuilder().BuildModel(builder);
        }
       
    }
}
