/*
 * Hands out one process-wide TaskFactory whose tasks run on a
 * LimitedConcurrencyLevelTaskScheduler. The limit is fixed on the first call: its argument if
 * given, otherwise the first MaximumLevelOfParalelism app setting; a result of 0 means the
 * processor count. Arguments on later calls are ignored.
 */
using System.Configuration;
using System.Threading.Tasks;

namespace RnD.Common.Utilities
{
    public class ConcurrentTaskFactory
    {
        private const string MaximumLevelOfParalelismConfigurationVariable = "MaximumLevelOfParalelism";
        private static TaskFactory _taskFactoryInstance;
        
        private ConcurrentTaskFactory()
        {
        }

        public static TaskFactory GetTaskFactory(int? aMaxDegreeOfParalelism = null)
        {
            if (_taskFactoryInstance == null)
            {
                var vMaximumLevelOfParalelism = 0;
                if (aMaxDegreeOfParalelism.HasValue)
                {
                    vMaximumLevelOfParalelism = aMaxDegreeOfParalelism.Value;
                }
                else //Try to read from configuration
                {
                    var vValues = ConfigurationManager.AppSettings.GetValues(MaximumLevelOfParalelismConfigurationVariable);
                    if (vValues != null && vValues.Length > 0)
                    {
                        // An unparseable setting leaves 0 and so falls back to the processor
                        // count; a negative value reaches the scheduler, whose constructor throws
                        // ArgumentOutOfRangeException.
                        int.TryParse(vValues[0], out vMaximumLevelOfParalelism);
                    }
                }

                _taskFactoryInstance = new TaskFactory(
                    new LimitedConcurrencyLevelTaskScheduler(
                        vMaximumLevelOfParalelism == 0 ? System.Environment.ProcessorCount : vMaximumLevelOfParalelism)
                    );
            }
            return _taskFactoryInstance;
        }
    }
}
