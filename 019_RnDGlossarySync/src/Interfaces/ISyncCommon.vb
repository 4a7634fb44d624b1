' Declares the shared lookups a synchronization run makes against a source and a target database,
' each reached through an IUnitOfWork. Methods that take two units of work come in pairs: an
' ...Exists check returning Boolean and a ResolveTarget... returning the entity type, keyed by
' lifecycle and version, status, or equipment type. Methods that take one unit of work fetch a
' single entity or text by an association id and, for versioned kinds, a version. Transfer objects
' call these getters with their SourceUnitOfWork to load referenced entities before wrapping them
' in their own transfer objects.
Imports RnD.Model.EF
Imports RnD.Model.Repo.Interfaces

Namespace Interfaces
Public Interface ISyncCommon

    ''' <summary>
    ''' The lifecycle check and resolution take the same four arguments, with id and version both
    ''' nullable, so one argument set serves both calls.
    ''' </summary>
    Function LifeCycleExists(ByVal aSourceUnitOfWork As IUnitOfWork, ByVal aDestinationUnitOfWork As IUnitOfWork, ByVal aLC As Decimal?, ByVal aLCVersion As Decimal?) As Boolean

    Function ResolveTargetLifeCycle(ByVal aSourceUnitOfWork As IUnitOfWork, ByVal aTargetUnitOfWork As IUnitOfWork, ByVal aLC As Decimal?, ByVal aLCVersion As Decimal?) As RndvLc

    ''' <summary>
    ''' Adds a nullable current status to the lifecycle key, so an object with no status can be
    ''' passed without conversion.
    ''' </summary>
    Function DoesSelfTargetingTransitionExist(ByVal aSourceUnitOfWork As IUnitOfWork, ByVal aDesitinationUnitOfWork As IUnitOfWork, ByVal aLC As Decimal?, ByVal aLCVersion As Decimal?, ByVal aCurrentStatus As Decimal?) As Boolean

    ''' <summary>
    ''' The status pair is keyed by one nullable SS value and, like the lifecycle pair, takes both
    ''' units of work.
    ''' </summary>
    Function StatusExists(ByVal aSourceUnitOfWork As IUnitOfWork, ByVal aDestinationUnitOfWork As IUnitOfWork, ByVal aSS As Decimal?) As Boolean

    Function ResolveTargetStatus(ByVal aSourceUnitOfWork As IUnitOfWork, ByVal aTargetUnitOfWork As IUnitOfWork, ByVal aSS As Decimal?) As RndvSs

    ''' <summary>
    ''' These two helpers work on strings only and take no unit of work: one reads an entity
    ''' connection string, the other a connection string name.
    ''' </summary>
    Function GetDatabaseName(ByVal aEntityConnectionString As String) As String

    Function GetConnectionString(ByVal aConnectionStringName As String) As String

    ''' <summary>
    ''' The attribute, layout, task and chart type getters take a non-nullable version, while the
    ''' info field, method, parameter, info profile, parameter profile, sample type, request type
    ''' and equipment getters accept Decimal?, so only the latter accept an association whose
    ''' version is empty.
    ''' </summary>
    Function GetAttributeByAssocIdAndVersion(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal, ByVal aVersionFromAssociation As Decimal) As RndvAu

    Function GetLayoutByAssocIdAndVersion(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal, ByVal aVersionFromAssociation As Decimal) As RndvLy

    Function GetTaskByAssocIdAndVersion(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal, ByVal aVersionFromAssociation As Decimal) As RndvTk

    Function GetChartTypeByAssocIdAndVersion(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal, ByVal aVersionFromAssociation As Decimal) As RndvCy

    Function GetInfoFieldByAssocIdAndVersion(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal, ByVal aVersionFromAssociation As Decimal?) As RndvIe

    ''' <summary>
    ''' Event templates are looked up by association id alone, like the other ...ByAssocId getters
    ''' such as regulation, allergen and location.
    ''' </summary>
    Function GetEventTemplateByAssocId(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvEt

    Function GetMethodByAssocIdAndVersion(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal, ByVal aVersionFromAssociation As Decimal?) As RndvMt

    ''' <summary>
    ''' The user lookups run in both directions, id to text and text to entity, each against the
    ''' single unit of work passed in.
    ''' </summary>
    Function GetUserProfileDescription(ByVal aUnitOfWork As IUnitOfWork, ByVal aUserProfileId As Decimal) As String

    Function GetUserName(ByVal aUnitOfWork As IUnitOfWork, ByVal aUserId As Decimal) As String

    Function GetUserProfileByDescription(ByVal aUnitOfWork As IUnitOfWork, ByVal aUserProfileDescription As String) As RndvUp

    Function GetUserByUsername(ByVal aUnitOfWork As IUnitOfWork, ByVal aUsername As String) As RndvUs

    ''' <summary>
    ''' Returns a plain Integer count for one profile id.
    ''' </summary>
    Function GetUserProfileUsersCount(ByVal aUnitOfWork As IUnitOfWork, ByVal aUserProfileId As Decimal) As Integer

    Function GetParameterByAssocIdAndVersion(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal, ByVal aVersionFromAssociation As Decimal?) As RndvPr

    Function GetInfoProfileByAssocIdAndVersion(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal, ByVal aVersionFromAssociation As Decimal?) As RndvIp

    ''' <summary>
    ''' Narrows the lookup beyond id and version with a numeric context and five string context
    ''' keys, all positional; the shorter overload below takes only id and version.
    ''' </summary>
    Function GetParameterProfileByAssocIdAndVersionAndContextAndContextKeys(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal, ByVal aVersionFromAssociation As Decimal?, ByVal aContext As Decimal, ByVal aContextKey1 As String, ByVal aContextKey2 As String, ByVal aContextKey3 As String, ByVal aContextKey4 As String, ByVal aContextKey5 As String) As RndvPp

    Function GetParameterProfileByAssocIdAndVersion(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal, ByVal aVersionFromAssociation As Decimal?) As RndvPp

    Function GetSampleTypeByAssocIdAndVersion(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal, ByVal aVersionFromAssociation As Decimal?) As RndvSt

    Function GetRequestTypeByAssocIdAndVersion(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal, ByVal aVersionFromAssociation As Decimal?) As RndvRt

    ''' <summary>
    ''' SynTransferObject calls this with its source unit of work and each association row's REG to
    ''' load the regulation it wraps.
    ''' </summary>
    Function GetRegulationByAssocId(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvReg

    Function GetAllergenByAssocId(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvAl

    Function GetLocationByAssocId(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvLo

    Function GetLocationTypeByAssocId(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvLoType

    Function GetSynonymByAssocId(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvSyn

    Function GetComponentGroupByAssocId(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvGr

    Function GetComponentFunctionByAssocId(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvFn

    Function GetStatusByAssocId(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvSs

    Function GetLifeCycleTypeByAssocId(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvLcType

    Function GetDatabaseVersion(ByVal aUnitOfWork As IUnitOfWork) As String

    ''' <summary>
    ''' Being a Sub, the compatibility check returns nothing to the caller; any outcome must show as
    ''' an exception or a change of state.
    ''' </summary>
    Sub CheckDatabasesCompatibility(ByVal aSourceUnitOfWork As IUnitOfWork, ByVal aTargetUnitOfWork As IUnitOfWork)

    Function GetEquipmentByAssocIdAndVersion(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal, ByVal aVersionFromAssociation As Decimal?) As RndvEq

    Function GetEquipmentTypeByAssocId(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvEqTp

    Function GetComponentByAssocId(ByVal aUnitOfWork As IUnitOfWork, ByVal aIDFromAssociation As Decimal) As RndvCp

    ''' <summary>
    ''' The equipment type pair takes a non-nullable Decimal, unlike the nullable lifecycle and
    ''' status keys.
    ''' </summary>
    Function EquipmentTypeExists(ByVal aSourceUnitOfWork As IUnitOfWork, ByVal aTargetUnitOfWork As IUnitOfWork, ByVal aEqTp As Decimal) As Boolean

    Function ResolveTargetEquipmentType(ByVal aSourceUnitOfWork As IUnitOfWork, ByVal aTargetUnitOfWork As IUnitOfWork, ByVal aEqTp As Decimal) As RndvEqTp

    ''' <summary>
    ''' Displayed names go in by value; the effective names come back through the two ByRef
    ''' parameters.
    ''' </summary>
    Sub GetEffectiveConnectionStrings(ByVal aSourceDisplayedConnectionName As String, ByVal aTargetDisplayedConnectionName As String, ByRef aSourceEffectiveConnectionName As String, ByRef aTargetEffectiveCOnnectionName As String)

End Interface
End Namespace
