/*
 * Builds the OData model entry for the RndvSs entity by overriding three hooks of
 * ModelBuilderBase<RndvSs>: one sets the key, one publishes the entity set, and one reshapes the
 * visible properties. The reshaping hides each raw column and publishes a companion property under
 * that column's name, so clients see the familiar field names backed by different members.
 * Navigations to related entities and several other members are left out of the model entirely.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSs_ModelBuilder : ModelBuilderBase<RndvSs>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSs> typeConfig)
        {
            // SS alone identifies a record in the service, so two rows sharing an SS value could
            // not be told apart by key.
            typeConfig.HasKey(x => x.SS);
        }

        protected override EntitySetConfiguration<RndvSs> RegisterEntitySet(ODataModelBuilder builder)
        {
            // "RndvSs" is the entity set name clients use in request paths, such as /RndvSs, so
            // renaming it changes the public URL.
            return builder.EntitySet<RndvSs>("RndvSs");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSs> typeConfig)
        {
            // Each flag is ignored before its _STR companion takes over the flag's name. Without
            // the Ignore, two properties would end up named alike, for example TRANSFERRED and the
            // renamed TRANSFERRED_STR. Only the name in the model changes; the CLR property keeps
            // its own name.
            typeConfig.Ignore(x => x.TRANSFERRED);

            typeConfig
                .Property(x => x.TRANSFERRED_STR)
                .Name = "TRANSFERRED";

            typeConfig.Ignore(x => x.LOG_HS);

            typeConfig
                .Property(x => x.LOG_HS_STR)
                .Name = "LOG_HS";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);

            typeConfig
                .Property(x => x.ALLOW_MODIFY_STR)
                .Name = "ALLOW_MODIFY";

            typeConfig.Ignore(x => x.ACTIVE);

            typeConfig
                .Property(x => x.ACTIVE_STR)
                .Name = "ACTIVE";

            typeConfig.Ignore(x => x.APPROVED);

            typeConfig
                .Property(x => x.APPROVED_STR)
                .Name = "APPROVED";

            typeConfig.Ignore(x => x.REJECTED);

            typeConfig
                .Property(x => x.REJECTED_STR)
                .Name = "REJECTED";

            typeConfig.Ignore(x => x.HISTORIC);

            typeConfig
                .Property(x => x.HISTORIC_STR)
                .Name = "HISTORIC";

            // NAME is replaced by NAME_MAIN published as NAME, and NAME_COMPUTED is published
            // separately as NAME_TRANSLATED, so a client receives both values. DESCRIPTION below
            // follows the same pattern.
            typeConfig.Ignore(x => x.NAME);

            typeConfig
                .Property(x => x.NAME_MAIN)
                .Name = "NAME";

            typeConfig
                .Property(x => x.NAME_COMPUTED)
                .Name = "NAME_TRANSLATED";

            typeConfig.Ignore(x => x.DESCRIPTION);

            typeConfig
                .Property(x => x.DESCRIPTION_MAIN)
                .Name = "DESCRIPTION";

            typeConfig
                .Property(x => x.DESCRIPTION_COMPUTED)
                .Name = "DESCRIPTION_TRANSLATED";

            // These navigation members are left out of the published type, so requests cannot
            // $expand or select the related entities through RndvSs.
            typeConfig.Ignore(x => x.RndvWp);
            typeConfig.Ignore(x => x.RndvEq);
            typeConfig.Ignore(x => x.RndvCy);
            typeConfig.Ignore(x => x.RndvUs);
            typeConfig.Ignore(x => x.RndvPl);
            typeConfig.Ignore(x => x.RndvWs);
            typeConfig.Ignore(x => x.RndvPlt);
            typeConfig.Ignore(x => x.RndvSsLang);
            typeConfig.Ignore(x => x.RndvWt);
            typeConfig.Ignore(x => x.RndvLoType);
            typeConfig.Ignore(x => x.RndvLo);
            typeConfig.Ignore(x => x.RndvUp);
            typeConfig.Ignore(x => x.RndvSd);
            typeConfig.Ignore(x => x.RndvPt);
            typeConfig.Ignore(x => x.RndvPr);
            typeConfig.Ignore(x => x.RndvStype);
            typeConfig.Ignore(x => x.RndvWf);
            typeConfig.Ignore(x => x.RndvWfIc);
            typeConfig.Ignore(x => x.RndvSp);
            typeConfig.Ignore(x => x.RndvSch);
            typeConfig.Ignore(x => x.RndvCm);
            typeConfig.Ignore(x => x.RndvContact);
            typeConfig.Ignore(x => x.RndvEn);
            typeConfig.Ignore(x => x.RndvReg);
            typeConfig.Ignore(x => x.RndvEnIc);
            typeConfig.Ignore(x => x.RndvComp);
            typeConfig.Ignore(x => x.RndvFn);
            typeConfig.Ignore(x => x.RndvGr);
            typeConfig.Ignore(x => x.RndvSyn);
            typeConfig.Ignore(x => x.RndvAl);
            typeConfig.Ignore(x => x.RndvTk);
            typeConfig.Ignore(x => x.RndvLy);
            typeConfig.Ignore(x => x.RndvFr);
            typeConfig.Ignore(x => x.RndvWfTp);
            typeConfig.Ignore(x => x.RndvSpIc);
            typeConfig.Ignore(x => x.RndvPp);
            typeConfig.Ignore(x => x.RndvMt);
            typeConfig.Ignore(x => x.RndvIp);
            typeConfig.Ignore(x => x.RndvIe);
            typeConfig.Ignore(x => x.RndvEt);
            typeConfig.Ignore(x => x.RndvSchEvIc);
            typeConfig.Ignore(x => x.RndvScs);
            typeConfig.Ignore(x => x.RndvScIc);
            typeConfig.Ignore(x => x.RndvRqIc);
            typeConfig.Ignore(x => x.RndvRts);
            typeConfig.Ignore(x => x.RndvDc);
            typeConfig.Ignore(x => x.RndvLcTrs);
            typeConfig.Ignore(x => x.RndvLcTrs1);
            typeConfig.Ignore(x => x.RndvScMe);
            typeConfig.Ignore(x => x.RndvSt);
            typeConfig.Ignore(x => x.RndvScPg);
            typeConfig.Ignore(x => x.RndvScPa);

            // These members stay on the CLR object but do not appear in the service metadata or in
            // serialized payloads.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
