' WCF service contract for a license server. It grants database and user licenses and reports
' databases, license usage and seat counts. Each operation appears twice: a blocking call and a
' Task-returning Async variant. Both share the same Action and ReplyAction, so WCF treats them as
' one operation on the wire and a client may call either. Replies are suite-license or license
' DTOs, Booleans or string arrays.
Namespace LicenseServer

''' <summary>
''' ConfigurationName is the contract name that client endpoint configuration uses to bind this
''' interface; renaming it breaks existing config entries.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="LicenseServer.IServerLicenseManager")>
Public Interface IServerLicenseManager

    ''' <summary>
    ''' Requests the license set for one database name and returns an RnDSuiteLicenses object.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerLicenseManager/TryGrant", ReplyAction:="http://tempuri.org/IServerLicenseManager/TryGrantResponse")>
    Function TryGrant(ByVal aDatabaseName As String) As RnDSuiteLicenses

    ''' <summary>
    ''' Async form of TryGrant; its Action must stay identical to the synchronous one.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerLicenseManager/TryGrant", ReplyAction:="http://tempuri.org/IServerLicenseManager/TryGrantResponse")>
    Function TryGrantAsync(ByVal aDatabaseName As String) As System.Threading.Tasks.Task(Of RnDSuiteLicenses)

    ''' <summary>
    ''' Requests a user seat in a module for a user on a host; the flags say whether the seat is
    ''' named and whether the user is external, and a Boolean comes back.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerLicenseManager/TryGrantUserLicense", ReplyAction:="http://tempuri.org/IServerLicenseManager/TryGrantUserLicenseResponse")>
    Function TryGrantUserLicense(ByVal aDatabase As String, ByVal aModule As String, ByVal aUsername As String, ByVal aHost As String, ByVal aNamedUser As Boolean, ByVal aExternalUser As Boolean) As Boolean

    ''' <summary>
    ''' Task-based twin of TryGrantUserLicense with the same parameters.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerLicenseManager/TryGrantUserLicense", ReplyAction:="http://tempuri.org/IServerLicenseManager/TryGrantUserLicenseResponse")>
    Function TryGrantUserLicenseAsync(ByVal aDatabase As String, ByVal aModule As String, ByVal aUsername As String, ByVal aHost As String, ByVal aNamedUser As Boolean, ByVal aExternalUser As Boolean) As System.Threading.Tasks.Task(Of Boolean)

    ''' <summary>
    ''' Returns database names as a plain string array.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerLicenseManager/GetDatabaseNames", ReplyAction:="http://tempuri.org/IServerLicenseManager/GetDatabaseNamesResponse")>
    Function GetDatabaseNames() As String()

    ''' <summary>
    ''' Async form of GetDatabaseNames.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerLicenseManager/GetDatabaseNames", ReplyAction:="http://tempuri.org/IServerLicenseManager/GetDatabaseNamesResponse")>
    Function GetDatabaseNamesAsync() As System.Threading.Tasks.Task(Of String())

    ''' <summary>
    ''' Per-database user licenses together with usage data.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerLicenseManager/GetDatabaseUserLicenses", ReplyAction:="http://tempuri.org/IServerLicenseManager/GetDatabaseUserLicensesResponse")>
    Function GetDatabaseUserLicenses(ByVal aDatabase As String) As DatabaseLicensesWithUsageDTO

    ''' <summary>
    ''' Async form of GetDatabaseUserLicenses.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerLicenseManager/GetDatabaseUserLicenses", ReplyAction:="http://tempuri.org/IServerLicenseManager/GetDatabaseUserLicensesResponse")>
    Function GetDatabaseUserLicensesAsync(ByVal aDatabase As String) As System.Threading.Tasks.Task(Of DatabaseLicensesWithUsageDTO)

    ''' <summary>
    ''' Per-database server licenses; the DTO type has no usage part, unlike the user variant.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerLicenseManager/GetDatabaseServerLicenses", ReplyAction:="http://tempuri.org/IServerLicenseManager/GetDatabaseServerLicensesResponse")>
    Function GetDatabaseServerLicenses(ByVal aDatabase As String) As DatabaseLicensesDTO

    ''' <summary>
    ''' Async form of GetDatabaseServerLicenses.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerLicenseManager/GetDatabaseServerLicenses", ReplyAction:="http://tempuri.org/IServerLicenseManager/GetDatabaseServerLicensesResponse")>
    Function GetDatabaseServerLicensesAsync(ByVal aDatabase As String) As System.Threading.Tasks.Task(Of DatabaseLicensesDTO)

    ''' <summary>
    ''' User licenses with seat counts; it takes no database parameter.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerLicenseManager/GetUserLicenses", ReplyAction:="http://tempuri.org/IServerLicenseManager/GetUserLicensesResponse")>
    Function GetUserLicenses() As LicenseWithSeatCountsDTO()

    ''' <summary>
    ''' Async form of GetUserLicenses.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerLicenseManager/GetUserLicenses", ReplyAction:="http://tempuri.org/IServerLicenseManager/GetUserLicensesResponse")>
    Function GetUserLicensesAsync() As System.Threading.Tasks.Task(Of LicenseWithSeatCountsDTO())

    ''' <summary>
    ''' Server licenses with seat counts; it takes no database parameter.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerLicenseManager/GetServerLicenses", ReplyAction:="http://tempuri.org/IServerLicenseManager/GetServerLicensesResponse")>
    Function GetServerLicenses() As LicenseWithSeatCountsDTO()

    ''' <summary>
    ''' Async form of GetServerLicenses.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerLicenseManager/GetServerLicenses", ReplyAction:="http://tempuri.org/IServerLicenseManager/GetServerLicensesResponse")>
    Function GetServerLicensesAsync() As System.Threading.Tasks.Task(Of LicenseWithSeatCountsDTO())
End Interface

End Namespace
