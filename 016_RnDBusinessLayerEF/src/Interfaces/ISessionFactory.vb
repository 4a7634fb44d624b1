Imports System.Transactions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.BusinessLayer.EF.Common

Namespace Interfaces

''' <summary>
''' Builds sessions over RnDConnection. The overloads differ in who controls transactions, licensing
''' and saving, so choose one by caller as noted on each. aBrowserGuid is a Guid, so its default is
''' Guid.Empty rather than null. aUseDataLanguagePref defaults to NullableBool.Null, which leaves
''' the preference unset. The overload that takes explicit licenses defaults aIsNested to True, so
''' pass False for a session that is not nested.
''' </summary>
Public Interface ISessionFactory

    ' Used by the batch processor and task loader
    Function Create(
        ByVal aConnectionString As String,
        ByVal aDataBaseAccessMode As Enums.DatabaseAccessMode,
        ByVal aTimeZoneId As Global.RnD.Common.TimeZone.TimeZoneId,
        Optional ByVal aTransactionId As Long? = Nothing,
        Optional ByVal taskDetails As RnD.BusinessLayer.Interfaces.TaskDefinition.TaskDetails = Nothing,
        Optional ByVal aBrowserGuid As Guid = Nothing,
        Optional ByVal aUseDataLanguagePref As Enums.NullableBool = Enums.NullableBool.Null,
        Optional ByVal aDataLanguage As String = Nothing,
        Optional ByVal aUserAppLanguagePref As String = Nothing,
        Optional ByVal aSourceConnectionString As String = Nothing,
        Optional ByVal aIsGsmSession As Boolean = False) As ISession(Of Global.RnD.Model.EF.RnDConnection)

    'Used by the GSM and rserv only 
    Function Create(
        ByVal aConnectionString As String,
        ByVal aTimeZoneId As Global.RnD.Common.TimeZone.TimeZoneId,
        Optional ByVal aIsGsmSession As Boolean = False) As ISession(Of Global.RnD.Model.EF.RnDConnection)

    ' used for webapi
    Function Create(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection)) As ISession(Of Global.RnD.Model.EF.RnDConnection)

    ' Used by the event manager: a backend session in the default access mode, or in the given one
    Function Create(ByVal aConnectionName As String) As ISession(Of Global.RnD.Model.EF.RnDConnection)

    Function Create(ByVal aConnectionName As String, ByVal aDataBaseAccessMode As Enums.DatabaseAccessMode) As ISession(Of Global.RnD.Model.EF.RnDConnection)

    ''' <summary>
    ''' Creates a specific RnDConnection session according to requirements provided within the received arguments.   
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' This is a very specific overload that is used whenever there is a need for a certain amount of control or freedom with 
    ''' regard to how/when RnDFramework calls <c>Save</c> on the session.
    ''' </para>
    ''' <para>
    ''' <strong>IMPORTANT!</strong> Generally speaking, this overload or the next shouldn't be used for producing sessions within any 
    ''' given aForms aspx page. Most of the aspx pages should only ever use the other three overloads for Create that require less
    ''' parameters than this one.
    ''' </para>
    ''' </remarks>
    Function Create(
        ByVal aConnectionString As String,
        ByVal aDataBaseAccessMode As Enums.DatabaseAccessMode,
        ByVal aTimeZoneId As Global.RnD.Common.TimeZone.TimeZoneId,
        ByVal aTransactionScope As TransactionScopeOption,
        ByVal threadSafeCache As ThreadSafeCache,
        Optional ByVal aTransactionId As Long? = Nothing,
        Optional ByVal aIsLicensingEnabled As Boolean = True,
        Optional ByVal aExistingSession As ISession(Of Global.RnD.Model.EF.RnDConnection) = Nothing,
        Optional ByVal aIsGsmSession As Boolean = False) As ISession(Of Global.RnD.Model.EF.RnDConnection)

    ''' <summary>
    ''' This is like the previous overload but has no shared cache. The optional licensing flag and
    ''' transaction id come in the opposite order here, so pass them by name to avoid swapping them.
    ''' </summary>
    Function Create(
        ByVal aConnectionString As String,
        ByVal aDataBaseAccessMode As Enums.DatabaseAccessMode,
        ByVal aTimeZoneId As Global.RnD.Common.TimeZone.TimeZoneId,
        ByVal aTransactionScope As TransactionScopeOption,
        Optional ByVal aIsLicensingEnabled As Boolean = True,
        Optional ByVal aTransactionId As Long? = Nothing,
        Optional ByVal aBrowserGuid As Guid = Nothing,
        Optional ByVal aExistingSession As ISession(Of Global.RnD.Model.EF.RnDConnection) = Nothing,
        Optional ByVal aIsGsmSession As Boolean = False) As ISession(Of Global.RnD.Model.EF.RnDConnection)

    ''' <summary>
    ''' <inheritdoc/>
    ''' </summary>
    ''' <remarks>
    ''' In spite of the work to close the following remarks should be ignored for now
    ''' <para>Some sessions are actually nested so the Licenses have to always be passed in after we device ways to maintain the info 
    ''' within RnDContext or withing isn't clear.</para>
    ''' </remarks>

    Function Create(
            ByVal aConnectionName As String,
            ByVal aDataBaseAccessMode As Enums.DatabaseAccessMode,
            ByVal aTimeZoneId As Global.RnD.Common.TimeZone.TimeZoneId,
            ByVal aThreadSafeCache As ThreadSafeCache,
            ByVal aLicenses As RnD.Common.IRnDSuiteLicenses,
            Optional ByVal aExistingSession As ISession(Of Global.RnD.Model.EF.RnDConnection) = Nothing,
            Optional ByVal aTask As RnD.BusinessLayer.Interfaces.TaskDefinition.TaskDetails = Nothing,
            Optional ByVal aIsGsmSession As Boolean = False,
            Optional ByVal aIsNested As Boolean = True
            ) As ISession(Of Global.RnD.Model.EF.RnDConnection)

End Interface

End Namespace
