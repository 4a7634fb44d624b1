using System;
using System.ServiceModel;
using RnD.Common.Exceptions;
using Xunit;

namespace RnD.Tests.CSharp
{
    // One licence stand-in at App.config's address at a time.
    [Collection("licence stand-in")]
    public class Part012Tests
    {
        /// <summary>
        /// The console's job: Ninject builds the event-aware factory from the program's arguments, the
        /// factory opens a backend session, and the session asks the licence server (the refusing stand-in,
        /// hosted here at the address App.config's client endpoint names) before anything else.
        /// </summary>
        [Fact]
        public void Main_WhenTheLicenseServerGrantsNothing_EndsInTheLicenceRefusal()
        {
            using (var lHost = new ServiceHost(typeof(LicenseServerStandIn.RefusingLicenseServer), new Uri("http://localhost:18734/LicenseServer")))
            {
                lHost.AddServiceEndpoint(typeof(RnD.BusinessLayer.EF.LicenseServer.IServerLicenseManager), new BasicHttpBinding(), string.Empty);
                lHost.Open();

                var lError = Assert.Throws<BusinessException>(() => AldaZa.ApiInitializer.Program.Main(new string[0]));

                Assert.Equal("No server license is available!", lError.Message);
            }
        }
    }
}
