/*
 * Runs the FenverexUpdatePasportNumber2 action against mocked entities and checks its number
 * formatting, its constructor guard and what it logs. Execute attaches a MemoryAppender to the
 * log4net repository of the LorriVio logger assembly, runs the action in a CustomContext and
 * returns only that action's events. The tests therefore judge outcomes by log level rather than
 * by thrown exceptions.
 */
using System.Linq;
using Actions;
using log4net.Appender;
using log4net.Core;
using Moq;
using RnD.API;
using RnD.Model;
using Xunit;

namespace RnD.Tests.CSharp
{
    public class Part024Tests
    {
        private static FenverexUpdatePasportNumber2 Action() => new FenverexUpdatePasportNumber2(new AdvancedAPI(null));

        private static LoggingEvent[] Execute(ICustomizationObject aEntity)
        {
            var lLog = new MemoryAppender();
            LorriVio.Logger.LogManager.GetLogger(typeof(Part024Tests));
            log4net.Config.BasicConfigurator.Configure(log4net.LogManager.GetRepository(typeof(LorriVio.Logger.LogManager).Assembly), lLog);
            Action().Execute(new CustomContext(aEntity, new Mock<IEventData>().Object));
            // Other loggers can write to the same repository, so filtering on the action's logger
            // name lets Single and Assert.Single count only the action's own events.
            return lLog.GetEvents().Where(x => x.LoggerName == typeof(FenverexUpdatePasportNumber2).FullName).ToArray();
        }

        [Fact]
        public void ThePassportCounterIsZeroPaddedToItsLastFourDigits()
        {
            // "7" is padded to "0007", and "12345" keeps only its last four digits, "2345".
            Assert.Equal("0007", Action().getFormedNumber("7"));
            Assert.Equal("2345", Action().getFormedNumber("12345"));
        }

        [Fact]
        public void TheActionNeedsTheAdvancedApi()
        {
            var lError = Assert.Throws<RnD.Common.Exceptions.BusinessException>(() => new FenverexUpdatePasportNumber2(new API.API(null)));
            Assert.Equal("Instance passed is not advanced API!", lError.Message);
        }

        [Fact]
        public void AnEntityThatIsNoSampleIsLeftAloneWithAWarning()
        {
            // A bare mock is an ICustomizationObject but not an ISample, and exactly one warning
            // must come back.
            var lWarning = Execute(new Mock<ICustomizationObject>().Object).Single(x => x.Level == Level.Warn);
            Assert.StartsWith("Cannot handle the following domain object type:", lWarning.RenderedMessage);
        }

        [Fact]
        public void AFailureWhileNumberingASampleIsLoggedNotThrown()
        {
            var lSample = new Mock<ISample>();
            // Only ID is set up on the mock, and Execute must return normally with exactly one
            // Error event.
            lSample.SetupGet(x => x.ID).Returns(7);
            Assert.Single(Execute(lSample.Object), x => x.Level == Level.Error);
        }
    }
}
