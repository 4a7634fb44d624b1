/*
 * Switches the current thread's culture to invariant until Dispose, which sets the disposing
 * thread back to the culture saved here, so it should be disposed on the creating thread.
 */
using System;
using System.Globalization;
using System.Threading;

namespace RnD.Common.Utilities
{
    public class SpreadSheetInvariantCultureScope : IDisposable
	{
		private readonly CultureInfo mInitialCulture;

		public SpreadSheetInvariantCultureScope()
		{
			var vThread = Thread.CurrentThread;
			mInitialCulture = vThread.CurrentCulture;
			vThread.CurrentCulture = CultureInfo.InvariantCulture;
		}

		public void Dispose()
		{
			Thread.CurrentThread.CurrentCulture = mInitialCulture;
		}
	}
}
