namespace RALSATO.Helpers.FARAuthorizer
{
    using RnD.BusinessLayer.Interfaces.Factory;
    using RnD.Common.Enums;


    /// <summary>
    /// Lets every caller through: access and licence checks both return true regardless of the
    /// factory.
    /// </summary>
    public class GrantFARAndLicenseAccess : IAuthorizer, IFarAuthorizer, ILicenseChecker
    {
        public bool IsAuthorized(IBusinessObjectFactory bof)
        {
            return true;
        }

        public bool IsLicenseGranted(IBusinessObjectFactory bof)
        {
            return true;
        }

        public string GetUserLicenseMessage(IBusinessObjectFactory bof)
        {
            // Fixed text; licences are always granted here, so this message has no effect on the
            // outcome.
            return "The user has no license to execute this operation.";
        }
    }

    /// <summary>
    /// Base for authorizers that forward to the factory's authorization service; a subclass
    /// provides only the application, feature and topic it protects.
    /// </summary>
    public abstract class LicenseAndFARAuthorizerBase : IAuthorizer, IFarAuthorizer, ILicenseChecker
    {
        protected abstract FunctionalAccessRights.APPLIC applic { get; }
        protected abstract FunctionalAccessRights.FEATURE feature { get; }
        protected abstract FunctionalAccessRights.TOPIC topic { get; }

        public bool IsAuthorized(IBusinessObjectFactory bof)
        {
            // Access is checked against all three values, while the licence checks below use the
            // application and, for granting, the feature only.
            return bof.Authorization.CheckAuthorization(applic, feature, topic);
        }

        public bool IsLicenseGranted(IBusinessObjectFactory bof)
        {
            // The name suggests granting may reserve a licence as a side effect, not just test for
            // one.
            return bof.Authorization.TryGrantUserLicense(applic, feature);
        }

        public string GetUserLicenseMessage(IBusinessObjectFactory bof)
        {
            return bof.Authorization.GetUserLicenseMessage(applic);
        }
    }

    /// <summary>
    /// Inherits unconditional access and licence grants.
    /// </summary>
    public class RndvLangFARAuthorizer : GrantFARAndLicenseAccess
    {
    }

    /// <summary>
    /// RNDV_SCOPEN
    /// This FAR Grants read access to Specification General Data FRs.
    /// </summary>
    public class RndvScOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_SCHC;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.Specification;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.SpecificationGeneralData;
    }

    /// <summary>
    /// RNDV_FMOPEN
    /// This FAR Grants read access to Firm FRs.
    /// </summary>
    public class RndvFmOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        /// <summary>
        /// Firm access comes from a different application than the other read rights shown.
        /// </summary>
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.QLARISSA;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.Firm;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.Firm;
    }

    /// <summary>
    /// RNDV_QLOPEN
    /// This FAR Grants read access to Qualification Levels IUD FRs.
    /// </summary>
    public class RndvDcOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        /// <summary>
        /// The summary names qualification levels, but the check is on parameter definition lists.
        /// </summary>
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_LIBR;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.ParameterDefinition;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.ParameterDefinitionLists;
    }

    /// <summary>
    /// RNDV_LCOPEN
    /// This FAR Grants read access to LoV IUD FRs.
    /// </summary>
    public class RndvLcOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_LIBR;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.ListofValues;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.ListofValuesIUD;
    }

    /// <summary>
    /// RNDV_RWOPEN
    /// This FAR Grants read, change, delete, lock access to Request FRs.
    /// </summary>
    public class RndvRqOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        /// <summary>
        /// Under R_LIBR, unlike the other object read rights in R_SCHC.
        /// </summary>
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_LIBR;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.Request;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.RequestRW;
    }

    /// <summary>
    /// RNDV_SCHOPEN
    /// This FAR Grants read access to Schematic FRs.
    /// </summary>
    public class RndvSchOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_SCHC;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.Schematic;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.Schematic;
    }

    /// <summary>
    /// RNDV_CHOPEN
    /// This FAR Grants read access to Change FRs.
    /// </summary>
    public class RndvChOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_SCHC;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.Change;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.Change;
    }

    /// <summary>
    /// RNDV_EQOPEN
    /// This FAR Grants read access to Equipment FRs.
    /// </summary>
    public class RndvEqOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_SCHC;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.Equipment;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.EquipmentDefinitionsGeneralMapping;
    }

    /// <summary>
    /// RNDV_PLOPEN
    /// This FAR Grants read access to Part List FRs.
    /// </summary>
    public class RndvPlOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_SCHC;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.PartList;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.PartListRW;
    }

    /// <summary>
    /// RNDV_WFOPEN
    /// This FAR Grants read access to Workflow FRs.
    /// </summary>
    public class RndvWfOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_SCHC;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.Workflow;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.Workflow;
    }

    /// <summary>
    /// RNDV_WSOPEN
    /// This FAR Grants read access to Workspace FRs.
    /// </summary>
    public class RndvWsOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_SCHC;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.Workspace;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.WorkspaceRW;
    }

    /// <summary>
    /// RNDV_MATLOPEN
    /// This FAR Grants read access to Material FRs.
    /// </summary>
    public class RndvMaterialOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.MATERIALS;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.Material;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.MaterialDefinitionsRW;
    }

    /// <summary>
    /// RNDV_CCOPEN
    /// This FAR Grants read access to Spend FRs.
    /// </summary>
    public class RndvSpOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.MATERIALS;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.Spend;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.SpendRW;
    }

    /// <summary>
    /// RNDV_COOPEN
    /// This FAR Grants read access to Contact FRs.
    /// </summary>
    public class RndvContactOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_LIBR;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.CompanyContacts;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.Company_Contact;
    }

    /// <summary>
    /// RNDV_PROPEN
    /// This FAR Grants read access to Price FRs.
    /// </summary>
    public class RndvPriceFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_LIBR;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.CommodityGroupMatrix;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.PriceRW;
    }

    /// <summary>
    /// RNDV_GCCOPEN
    /// This FAR Grants Configure access to All Configuration Modules like PIF, Input quote... as well as View access to Report Writer.
    /// </summary>
    public class RndvGeneralConfigModuleOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        /// <summary>
        /// The three configuration-module authorizers share feature and topic and differ only in
        /// application, so each gets its own licence.
        /// </summary>
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_LIBR;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.ConfigureConfigurationModules;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.ConfigureConfigurationModules;
    }

    /// <summary>
    /// RNDV_SCCOPEN
    /// This FAR Grants Configure access to All Configuration Modules like PIF, Input quote... as well as View access to Report Writer.
    /// </summary>
    public class RndvSpecConfigModuleOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.MATERIALS;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.ConfigureConfigurationModules;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.ConfigureConfigurationModules;
    }

    /// <summary>
    /// RNDV_QCCOPEN
    /// This FAR Grants Configure access to All Configuration Modules like PIF, Input quote... as well as View access to Report Writer.
    /// </summary>
    public class RndvQualityConfigModuleOpenFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_SCHC;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.ConfigureConfigurationModules;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.ConfigureConfigurationModules;
    }

    /// <summary>
    /// RNDV_UVOPEN
    /// This FAR Grants read access to User's Profile FR.
    /// </summary>
    public class RndvUpViewFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_LIBR;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.SetupView;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.UserProfileReadOnly;
    }

    /// <summary>
    /// RNDV_USVIEW
    /// This FAR Grants read access to User Group Settings FR.
    /// </summary>
    public class RndvUsViewFARAuthorizer : LicenseAndFARAuthorizerBase
    {
        protected override FunctionalAccessRights.APPLIC applic => FunctionalAccessRights.APPLIC.R_LIBR;
        protected override FunctionalAccessRights.FEATURE feature => FunctionalAccessRights.FEATURE.SetupView;
        protected override FunctionalAccessRights.TOPIC topic => FunctionalAccessRights.TOPIC.UserGroupReadOnly;
    }
}
