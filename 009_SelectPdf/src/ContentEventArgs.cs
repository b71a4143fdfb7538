/*
 * Event arguments carrying one BufferedWriter2. The constructor rejects null, so Content() never
 * returns null.
 */
#pragma warning disable

using System;
using System.Diagnostics;


	internal sealed class ContentEventArgs : EventArgs
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private BufferedWriter2 writer;

		internal ContentEventArgs(BufferedWriter2 P_0)
		{
			if (P_0 == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75526855));
			}
			this.writer = P_0;
		}

		internal BufferedWriter2 Content()
		{
			return this.writer;
		}
	}
