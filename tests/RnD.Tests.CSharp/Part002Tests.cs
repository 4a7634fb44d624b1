/*
 * Checks that the configuration sections load with the values the test process's configuration
 * holds, and how a licence aspect's OnEntry decides between throwing, skipping the call and
 * letting it run. The aspect's decision rests on the licence flags of the instance it is handed.
 * That instance is a local IHasLicenses owner whose flags start all false, so each test grants
 * only what it sets. The file also checks how an enum value is turned into its description text,
 * and that the time-based scheduler returns with an error rather than spinning when a frequency
 * cannot move a past date forward.
 */
using System;
using System.Configuration;
using System.Linq;
using System.Threading.Tasks;
using PostSharp.Aspects;
using RnD.Common;
using RnD.Common.Attributes.Licenses;
using RnD.Common.Configuration;
using RnD.Common.Configuration.Sections;
using RnD.Common.Configuration.Sections.CallCommands;
using RnD.Common.Enums;
using RnD.Common.Exceptions;
using RnD.Common.Interfaces;
using RnD.Common.Schedulers;
using Xunit;

namespace RnD.Tests.CSharp
{
    public class Part002Tests
    {
        [Fact]
        public void RnDSuiteConfiguration_ReadsTheRnDSection()
        {
            // The expected values below are fixed data of the configuration this test process
            // loads, so a change to that configuration must be matched here.
            var lSection = RnDSuiteConfiguration.ReadConfiguration();

            // Connections and TargetConnections are both looked up by key, so "Main" and "Plant"
            // must exist as named entries, or the lookup gives nothing to assert on.
            var lConnection = lSection.GlossarySync.Connections["Main"];
            Assert.Equal("MainDb", lConnection.Effective);
            Assert.Equal("licenses", lConnection.TargetConnections["Plant"].LicenseServerName);
            Assert.Equal(45, lSection.MessageDispatcher.DuplexCommunicationTimeout.WCFTimeout);
            Assert.Equal("scheduler", lSection.TimedEvents.Scheduler.Username);
        }

        [Fact]
        public void EXFNConfiguration_ReadsTheEXFNSection()
        {
            var lSection = EXFNConfiguration.ReadEXFNConfiguration();

            Assert.Equal("http://localhost/auth", lSection.Authorization.Token.AuthServerUrl);
            // Single fails the test when the section holds no command or more than one, so the
            // configuration must hold exactly one command.
            var lCommand = lSection.CallCommands.Cast<CommandElement>().Single();
            Assert.Equal("Sample", lCommand.Type);
            Assert.Equal("secret", lCommand.Password);
            // RetryEveryMinutes is compared as the text "5", so the element exposes it as a
            // string, not a number.
            Assert.Equal("5", lCommand.RetryEveryMinutes);
        }

        /// <summary>
        /// Mono, which runs these tests, reads such a section and leaves the required value unset
        /// (.NET refuses the section when it is read), so the test checks that it is required and unset.
        /// </summary>
        [Fact]
        public void EXFNSection_WithoutARequiredAttribute_LeavesItRequiredAndUnset()
        {
            // The cast needs the named section to be declared with the EXFN section type; the
            // section exists only to leave out the password.
            var lSection = (EXFNConfigSection)ConfigurationManager.GetSection("EXFNWithoutPassword");
            // Properties is keyed by the attribute name as written in the configuration,
            // "password", not by the C# property name.
            var lPassword = lSection.CallCommands.Cast<CommandElement>().Single().ElementInformation.Properties["password"];

            Assert.True(lPassword.IsRequired);
            // Default as the origin means no value came from the file, which is how an unset
            // required attribute shows under Mono.
            Assert.Equal(PropertyValueOrigin.Default, lPassword.ValueOrigin);
        }

        [Fact]
        public void LicenseAttribute_WithoutItsLicence_ThrowsBusinessException()
        {
            var lOwner = new LicensedObject();
            // Granting a different licence proves the aspect checks the GMP flag itself, not just
            // whether any licence is granted.
            lOwner.Licenses.RnDSuiteCharts = true;

            // The owner is passed as the instance the aspect inspects; the arguments are null
            // because only the instance's licences matter here.
            var lException = Assert.Throws<BusinessException>(() => new GMPLicenseAttribute().OnEntry(new MethodExecutionArgs(lOwner, null)));
            Assert.Equal("NOGMPLicense", lException.Message);
        }

        [Fact]
        public void LicenseAttribute_WithoutItsLicenceAndThrowOff_ReturnsWithoutRunning()
        {
            var lArgs = new MethodExecutionArgs(new LicensedObject(), null);

            // With false, a missing licence sets FlowBehavior to Return instead of throwing, so
            // the guarded method body is skipped.
            new GMPLicenseAttribute(false).OnEntry(lArgs);

            Assert.Equal(FlowBehavior.Return, lArgs.FlowBehavior);
        }

        [Fact]
        public void LicenseAttribute_WithItsLicence_LetsTheCallRun()
        {
            var lOwner = new LicensedObject();
            lOwner.Licenses.RnDSuiteGMP = true;
            var lArgs = new MethodExecutionArgs(lOwner, null);

            new GMPLicenseAttribute().OnEntry(lArgs);

            // Default means OnEntry left the flow alone and the guarded method runs as normal.
            Assert.Equal(FlowBehavior.Default, lArgs.FlowBehavior);
        }

        [Fact]
        public void GetDescription_GivesTheDescriptionOrTheValueText()
        {
            // A defined member with a description gives that text; the undefined value 99 has
            // none, so its number comes back as "99".
            Assert.Equal("#", AllowModify.InTransition.GetDescription());
            Assert.Equal("99", ((AllowModify)99).GetDescription());
        }

        /// <summary>
        /// A past schedule that never steps forward (0 days, or half a month that truncates to 0) is refused,
        /// for the next date and for the next time-out date alike, instead of looping for ever.
        /// </summary>
        [Fact]
        public void TimeBasedScheduler_RefusesAFrequencyThatNeverStepsForward()
        {
            var lScheduler = new TimeBasedScheduler();
            // Three days back puts the last run in the past, so the scheduler has to step forward
            // to reach a future date.
            var lLastScheduled = DateTimeOffset.UtcNow.AddDays(-3);
            // Each call loops forever if not refused: 0 days adds nothing, and 0.5 months
            // truncates to 0 months.
            var lCalls = new Func<DateTimeOffset>[]
            {
                () => lScheduler.GetNextDate(FrequencyUnit.Days.GetDescription(), 0m, lLastScheduled, TimeZoneInfo.Utc, NullableBool.False, null, null, NullableBool.False, null, null),
                () => lScheduler.GetNextTimeOutDate(FrequencyUnit.Months.GetDescription(), 0.5m, lLastScheduled, TimeZoneInfo.Utc, NullableBool.False, null, null),
            };

            foreach (var lCall in lCalls)
            {
                var lTask = Task.Run(lCall);
                // Waiting on an empty continuation returns true once the call ends in any state,
                // so a fault does not throw out of Wait; after 10 seconds the assert fails instead
                // of hanging the run.
                Assert.True(((Task)lTask).ContinueWith(t => { }).Wait(TimeSpan.FromSeconds(10)), "the scheduler did not return");
                // Task.Exception wraps the fault in an AggregateException, so the scheduler's own
                // exception is its inner one.
                Assert.IsType<BusinessException>(lTask.Exception.InnerException);
            }
        }

        /// <summary>
        /// The public Licenses property is of the concrete type so tests can set flags, and the
        /// explicit member hands the same object to IHasLicenses.
        /// </summary>
        private class LicensedObject : IHasLicenses
        {
            public Licenses Licenses { get; } = new Licenses();

            IRnDSuiteLicenses IHasLicenses.Licenses => Licenses;
        }

        /// <summary>
        /// Every flag starts false and every count 0, so a licence is granted only when a test sets
        /// it.
        /// </summary>
        private class Licenses : IRnDSuiteLicenses
        {
            public string Owner { get; set; }
            public bool RnDSuiteFoundation { get; set; }
            public bool RnDSuiteSpecificationManagement { get; set; }
            public bool RnDSuiteQualityManagement { get; set; }
            public bool RnDSuiteReporting { get; set; }
            public bool RnDSuiteQualityTask { get; set; }
            public bool RnDSuiteScc { get; set; }
            public bool RnDSuiteGMP { get; set; }
            public bool RnDSuiteGSM { get; set; }
            public bool RnDSuiteCharts { get; set; }
            public bool RnDSuiteEqMgt { get; set; }
            public bool DisclaimerNeeded { get; set; }
            public int QualityMgtConcurrentClient { get; set; }
            public int QualityMgtNamedUser { get; set; }
            public int SpecificationMgtConcurrentClient { get; set; }
            public int SpecificationMgtNamedUser { get; set; }
            public int SpecificationMgtConcurrentConsumer { get; set; }
            public int SpecificationMgtNamedConsumer { get; set; }
            public int FormulaMgtConcurrentClient { get; set; }
            public int FormulaMgtNamedUser { get; set; }
            public int QualityTaskConcurrentClient { get; set; }
            public int ReportingConcurrentClient { get; set; }
            public int ExternalNamedUser { get; set; }
        }
    }
}
