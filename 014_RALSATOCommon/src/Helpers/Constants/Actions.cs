/*
 * String keys that name actions on BOMs, materials, samples, requests, specifications, plants,
 * attributes, documents, access rights and prices. Each value is produced by nameof, so it equals
 * its own identifier: UpdateBom holds the text "UpdateBom". Using these constants in place of
 * literal strings lets the compiler catch a misspelt action name.
 */
namespace RALSATO.Common.Helpers.Constants
{
    public static class Actions
    {
        /// <summary>
        /// Renaming this identifier also renames its string value, so any action text already
        /// stored or sent under the old name would stop matching.
        /// </summary>
        public const string UpdateBom = nameof(UpdateBom);

        public const string CreateBom = nameof(CreateBom);

        public const string ClearBom = nameof(ClearBom);

        public const string CreateMaterial = nameof(CreateMaterial);

        public const string UpdateMaterial = nameof(UpdateMaterial);

        public const string CreateSampleBySampleTypeId = nameof(CreateSampleBySampleTypeId);

        public const string CreateSampleByShortDescription = nameof(CreateSampleByShortDescription);

        public const string CreateRequestByRequestTypeId = nameof(CreateRequestByRequestTypeId);

        public const string CreateRequestByRequestTypeShortDescription = nameof(CreateRequestByRequestTypeShortDescription);

        public const string CreateSpecification = nameof(CreateSpecification);

        public const string CreateNewVersion = nameof(CreateNewVersion);

        /// <summary>
        /// Copy and Update, like every member here, are const. Referencing assemblies embed the
        /// text itself, so changing a value needs those assemblies rebuilt.
        /// </summary>
        public const string Copy = nameof(Copy);

        public const string AddPlant = nameof(AddPlant);

        public const string RemovePlant = nameof(RemovePlant);

        public const string UpdatePlant = nameof(UpdatePlant);

        public const string AddAttribute = nameof(AddAttribute);

        public const string RemoveAttribute = nameof(RemoveAttribute);

        public const string UpdateAttribute = nameof(UpdateAttribute);

        public const string AssignRequest = nameof(AssignRequest);

        public const string AssignSample = nameof(AssignSample);

        public const string AssignSpecification = nameof(AssignSpecification);

        public const string AssignPhantomSpecification = nameof(AssignPhantomSpecification);

        public const string UnassignRequest = nameof(UnassignRequest);

        public const string UnassignSample = nameof(UnassignSample);

        public const string UnassignSpecification = nameof(UnassignSpecification);

        public const string ChangeStatus = nameof(ChangeStatus);

        public const string GetNextAvailableStatuses = nameof(GetNextAvailableStatuses);

        public const string UploadExistingDocuments = nameof(UploadExistingDocuments);

        public const string UploadNewDocuments = nameof(UploadNewDocuments);

        public const string Update = nameof(Update);

        public const string ImportMaterialFromERP = nameof(ImportMaterialFromERP);

        public const string UpdateComponents = nameof(UpdateComponents);

        /// <summary>
        /// Acronyms keep the identifier's casing, so the values are exactly "UpdatePPSG" and
        /// "ImportMaterialFromERP". Ordinary string equality would not match "UpdatePpsg".
        /// </summary>
        public const string UpdatePPSG = nameof(UpdatePPSG);

        public const string BomExplosion = nameof(BomExplosion);
        public const string CreateExternalMaterial = nameof(CreateExternalMaterial);

        public const string InitFormulation = nameof(InitFormulation);

        public const string UpdateFWBMaterials = nameof(UpdateFWBMaterials);

        public const string GetDefaultSystemFormat = nameof(GetDefaultSystemFormat);
        /// <summary>
        /// The access-right and price keys follow the same Add/Update/Remove and Create/Update
        /// naming as the plant, attribute and material keys above.
        /// </summary>
        public const string AddAccessRight = nameof(AddAccessRight);
        public const string UpdateAccessRight = nameof(UpdateAccessRight);
        public const string RemoveAccessRight = nameof(RemoveAccessRight);

        public const string CreatePrice = nameof(CreatePrice);
        public const string UpdatePrice = nameof(UpdatePrice);
    }
}
