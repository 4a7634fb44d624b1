/*
 * Fixed user-facing texts for results and errors. Some are complete sentences, some hold
 * composite-format placeholders such as {0} and {1} that must be filled with string.Format, and a
 * few are fragments meant to be joined with other text. The @ prefix changes nothing here because
 * none of the strings contain backslashes or double quotes, so verbatim and regular literals
 * produce the same text.
 */
namespace RALSATO.Common.Helpers.Constants
{
    public static class Messages
    {
        public const string AccessRightAdded = @"The Access Right was added successfully";
        public const string AccessRightRemovedSucceeded = @"Access Right removed successfully";
        public const string AccessRightNotFound = @"Access Right not found";
        /// <summary>
        /// The allowed codes W and R are written into the sentence itself, so accepting another
        /// code would leave this message listing only these two.
        /// </summary>
        public const string AccessRightIncorrect = @"Access Right Incorrect. Please write one of the following: W, R.";
        /// <summary>
        /// Plain text with no placeholder: the required count of one is part of the sentence and is
        /// not passed in.
        /// </summary>
        public const string IncorrectNumberOfIdentifiers = @"Only one identifier should be provided!";
        public const string BomHeaderDoesNotExists = @"Bom Header doesn't exists, needs to be created first";
        public const string BomCreated = @"Bom creation succeeded";
        public const string BomUpdated = @"Bom update succeeded";
        public const string BomCleared = @"Bom clear succeeded";
        public const string CompListUpdated = @"Component list update succeeded";
        public const string UpdateSucceeded = @"Update succeeded";
        /// <summary>
        /// This is a fragment with no subject and no number. For example, "Amount " +
        /// MinValueErrorMessage + " 0" gives "Amount must contain a value greater than or equal to
        /// 0".
        /// </summary>
        public const string MinValueErrorMessage = @"must contain a value greater than or equal to";
        public const string ExceptionFilterMessage = @"An exception occurred, see logs for more details.";
        public const string AttributeRemovedSucceeded = @"Attribute removed successfully";
        public const string AttributeNotFound = "The attribute was not found!";
        public const string PlantRemovedSucceeded = @"Plant removed successfully";
        public const string PlantAddedSucceeded = @"Plant added successfully";
        public const string PlantNotFound = "The plant was not found!";
        public const string PlantUpdated = @"The plant was updated";
        public const string SameStatus = "The entity's status and the given status are the same";
        public const string StatusChangeError = "Cannot change the status to the given status";
        public const string NotSupportedType = "The given type is not supported!";
        public const string StatusChangeSucceeded = @"Status change succeeded";
        /// <summary>
        /// Ends with a space after "must have ", so appended text such as a count or a list of
        /// parameters follows without an extra separator.
        /// </summary>
        public const string ParametersMissing = @"Some parameters might be missing, this action must have ";
        public const string MissingArguments = @"Missing arguments!";
        public const string InfocardNotFound = @"Info Card can not be found.";
        public const string InfoFieldNotFound = @"Info Field can not be found.";
        public const string SampleNotFound = @"Sample can not be found.";
        public const string SpecificationNotFound = @"Specification can not be found.";
        public const string SpecificationCanNotBeModified = @"Specification can not be modified.";
        public const string MethodNotFound = @"Method can not be found.";
        public const string MethodCellNotFound = @"Method Cell can not be found";
        public const string ParameterNotFound = @"Parameter can not be found.";
        public const string ParameterGroupNotFound = @"Parameter Group can not be found.";
        public const string AnErrorOccurred = @"An error occurred";
        public const string UploadSucceeded = @"Upload succeeded";
        public const string InvalidFileContent = @"Invalid file content.";
        /// <summary>
        /// The authorization texts have no placeholder, so they cannot name the user or the
        /// operation that was refused.
        /// </summary>
        public const string NoAuthenticationConfigured = @"No authentication configured.";
        public const string UserUnauthorized = @"The user is not authorized to execute this operation.";
        public const string UserHasNoLicense = @"The user has no license to execute this operation.";
        public const string DocumentNotFound = @"The document was not found!";
        public const string NotABomInfofield = @"InfoField doesn't exists or it isn't a bom InfoField";
        public const string BomHeaderAlreadyExists = @"BomHeader can not be created, already exists.";
        public const string DuplicateItemNumbers = @"Duplicate item numbers are not allowed.";
        /// <summary>
        /// {0} is filled by string.Format: string.Format(BomItemNumberDoesNotExists, 10) gives
        /// "BomItem with item number 10 does not exists." Formatting with no argument throws
        /// FormatException, and showing the raw text leaves the braces visible.
        /// </summary>
        public const string BomItemNumberDoesNotExists = @"BomItem with item number {0} does not exists.";
        public const string PropertyNotFound = @"Property {0} does not exists.";
        public const string NotCompListInfoField = @"InfoField doesn't exists or it is not a Component List Infofield";
        public const string ComponentIdentifierDoesNotExists = @"Component with identifier {0} does not exist.";
        public const string ComponentAlreadyExist = @"Component has been already added to this level";
        public const string ParentComponentDoesNotExist = @"Parent component with identifier {0} does not exist";
        public const string ComponentNotActive = @"Component {0} can't be added because it is not active.";
        public const string NotPPSGInfoField = @"InfoField doesn't exists or it is not a Parameter Profile Spec Set Grid Infofield";
        public const string ParameterSequenceDoesNotExists = @"Parameter with sequence {0} does not exist.";
        public const string PPSGUpdated = "PPSG update succeeded";
        public const string AttributeDoesNotExists = @"Attribute with sequence {0} does not exist.";
        public const string NotConfigurableUnit = @"The Unit {0} can't be set.";
        public const string AttributeDoesNotExistInLayout = @"The Attribute {0} does not exist in layout. It can be added to the parameter spec set.";
        /// <summary>
        /// Two placeholders: {0} takes the allergen and {1} the component, in that order. Giving
        /// string.Format only one argument throws FormatException.
        /// </summary>
        public const string AllergenDoesNotExist = @"The Allergen {0} does not exist or is already assigned to the component {1}";
        /// <summary>
        /// Same two-argument shape: the spec set sequence fills {0} and its frequency type fills
        /// {1}.
        /// </summary>
        public const string SpecSetFrequencyTypeError = @"The spec set with sequence {0} can't be removed, it is added with frequency type {1}.";
        public const string SpecSetSequenceDoesNotExist = @"The spec set with sequence {0} can't be removed, because it does not exist.";
        public const string PlantDoesNotExist = @"Plant with ShortDescription {0} does not exist.";
        public const string LocationIsNotPlant = @"Location with ShortDescription {0} is not a Plant type location.";
        public const string LocationDoesNotExist = @"Location with ShortDescription {0} does not exist";
        public const string FWBInitializationSuccess = @"Formulation was initialized successfully.";
        public const string RequestDoesNotHaveFWB = @"Request with id {0} has no formula workbench.";
        public const string RequestHasAlreadyAFormulation = @"Request with id {0} has a formula already.";
        /// <summary>
        /// Only {0} is a placeholder, for the specification. Alternative, Plant and Bom Usage are
        /// named in the text but not filled in.
        /// </summary>
        public const string BomInfoFieldNotFound = @"Bom infofield with with the given Alternative, Plant and Bom Usage was not found on specification {0}";
        public const string FWBUpdated = "FWB Materials update succeeded";
        public const string FWBMaterialUniqueIdDoesNotExists = @"Formulation material with unique id {0} does not exist.";
        public const string MaterialCantBeRemoved = @"Material with unique id {0} can't be removed, because it does not exist.";
        public const string MaterialAddArgumentMissing = @"Missing argument: Alternative, BomUsage or Location.";
        public const string MaterialNotFound = @"The material can not be found";
        public const string FmMatDoesNotExist = @"Formulation Material with unique id {0} does not exist.";
        public const string FmMatRootAlreadyExist = "A root material already exists.";
        public const string PriceableDoesNotExist = @"The priceable object does not exist!";
        /// <summary>
        /// {0} takes a single value, so several keys must be joined first. For example,
        /// string.Join(", ", keys) with keys A and B yields "...: A, B".
        /// </summary>
        public const string ContextKeysNotSuported = "The following context keys are not supported: {0}";
        public const string IncorrectSequance = @"The sequence is incorrect!";
        /// <summary>
        /// Messages without placeholders can still go through string.Format: extra arguments are
        /// ignored and the text comes back as written.
        /// </summary>
        public const string CanNotBeModified = @"This object can not be modified!";
    }
}
