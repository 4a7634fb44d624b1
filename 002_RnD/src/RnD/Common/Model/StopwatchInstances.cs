namespace RnD.Common.Model
{
    using System.Collections.Concurrent;
    using System.Diagnostics;

    /// <summary>
    /// Tracks session time, the time of the current customisation call, and a running total for
    /// each custom function keyed by function type and name.
    /// </summary>
    public class StopwatchInstances
    {
        public readonly Stopwatch SessionTime;
        public readonly Stopwatch CustomisationTime;
        private readonly ConcurrentDictionary<string, Stopwatch> TotalTimePerCustomFunction;

        public StopwatchInstances()
        {
            this.SessionTime = new Stopwatch();
            this.CustomisationTime = new Stopwatch();
            this.TotalTimePerCustomFunction = new ConcurrentDictionary<string, Stopwatch>();
        }

        public Stopwatch TotalTimeForFunction(string aFunctionName, string aFunctionType)
        {
            // The key joins type then name, so type Validation and name Check give
            // Validation_Check.
            string lKeyName = aFunctionType + "_" + aFunctionName;
            // Once the key exists the stored stopwatch is returned, so repeated start and stop
            // calls add up into one total per key.
            return this.TotalTimePerCustomFunction.GetOrAdd(lKeyName, new Stopwatch());
        }

        public void StartTimerForFunction(string aFunctionName, string aFunctionType)
        {
            this.TotalTimeForFunction(aFunctionName, aFunctionType).Start();
            this.CustomisationTime.Start();
        }

        public void StopTimerForFunction(string aFunctionName, string aFunctionType)
        {
            this.TotalTimeForFunction(aFunctionName, aFunctionType).Stop();
            this.CustomisationTime.Stop();
            // CustomisationTime is reset after every stop, so it covers only the latest call while
            // the per-function stopwatches keep their totals.
            this.CustomisationTime.Reset();
        }
    }
}
