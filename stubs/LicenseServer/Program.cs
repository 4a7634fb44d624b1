// Stand-in for the product's licence server, which is not part of this code: a WCF service over
// basicHttpBinding implementing the business layer's IServerLicenseManager contract. It grants
// nothing: every server licence flag is off, every user licence is refused, and it knows no
// databases. Start: LicenseServer.exe [base address], default: the Address of its App.config (127.0.0.1).
using System;
using System.ServiceModel;
using System.Threading;
using System.Threading.Tasks;
using RnD.BusinessLayer.EF.LicenseServer;

namespace LicenseServerStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class RefusingLicenseServer : IServerLicenseManager
    {
        public RnDSuiteLicenses TryGrant(string aDatabaseName)
        {
            Console.WriteLine("TryGrant({0}): refused", aDatabaseName);
            return new RnDSuiteLicenses();
        }

        public Task<RnDSuiteLicenses> TryGrantAsync(string aDatabaseName) => Task.FromResult(TryGrant(aDatabaseName));

        public bool TryGrantUserLicense(string aDatabase, string aModule, string aUsername, string aHost, bool aNamedUser, bool aExternalUser)
        {
            Console.WriteLine("TryGrantUserLicense({0}, {1}, {2}): refused", aDatabase, aModule, aUsername);
            return false;
        }

        public Task<bool> TryGrantUserLicenseAsync(string aDatabase, string aModule, string aUsername, string aHost, bool aNamedUser, bool aExternalUser) =>
            Task.FromResult(TryGrantUserLicense(aDatabase, aModule, aUsername, aHost, aNamedUser, aExternalUser));

        public string[] GetDatabaseNames() => new string[0];

        public Task<string[]> GetDatabaseNamesAsync() => Task.FromResult(GetDatabaseNames());

        public DatabaseLicensesWithUsageDTO GetDatabaseUserLicenses(string aDatabase) => new DatabaseLicensesWithUsageDTO();

        public Task<DatabaseLicensesWithUsageDTO> GetDatabaseUserLicensesAsync(string aDatabase) => Task.FromResult(GetDatabaseUserLicenses(aDatabase));

        public DatabaseLicensesDTO GetDatabaseServerLicenses(string aDatabase) => new DatabaseLicensesDTO();

        public Task<DatabaseLicensesDTO> GetDatabaseServerLicensesAsync(string aDatabase) => Task.FromResult(GetDatabaseServerLicenses(aDatabase));

        public LicenseWithSeatCountsDTO[] GetUserLicenses() => new LicenseWithSeatCountsDTO[0];

        public Task<LicenseWithSeatCountsDTO[]> GetUserLicensesAsync() => Task.FromResult(GetUserLicenses());

        public LicenseWithSeatCountsDTO[] GetServerLicenses() => new LicenseWithSeatCountsDTO[0];

        public Task<LicenseWithSeatCountsDTO[]> GetServerLicensesAsync() => Task.FromResult(GetServerLicenses());
    }

    public static class Program
    {
        public static void Main(string[] args)
        {
            var lAddress = new Uri(args.Length > 0 ? args[0] : System.Configuration.ConfigurationManager.AppSettings["Address"]);
            using (var lHost = new ServiceHost(typeof(RefusingLicenseServer), lAddress))
            {
                lHost.AddServiceEndpoint(typeof(IServerLicenseManager), new BasicHttpBinding(), string.Empty);
                lHost.Open();
                Console.WriteLine("Licence server stand-in listening on {0}", lAddress);
                using (var lStop = new ManualResetEvent(false))
                {
                    Console.CancelKeyPress += (s, e) => { e.Cancel = true; lStop.Set(); };
                    AppDomain.CurrentDomain.ProcessExit += (s, e) => lStop.Set();
                    lStop.WaitOne();
                }
            }
        }
    }
}
