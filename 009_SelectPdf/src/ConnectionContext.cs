/*
 * Event arguments that carry a required PlacedItem, checked for null in the constructor. They also
 * carry a PdfPage4 that handlers can read and replace through GetState and SetState, and it stays
 * null until SetState is called.
 */
#pragma warning disable

using System;
using System.Diagnostics;


	public class ConnectionContext : FlagEventArgs
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private PlacedItem item;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private PdfPage4 page;

		public ConnectionContext(PlacedItem P_0)
		{
			if (P_0 == null)
			{
				throw new ArgumentNullException(StringResolver.Decode(-75609379));
			}
			this.item = P_0;
		}

		public PlacedItem GetHandler()
		{
			return this.item;
		}

		public PdfPage4 GetState()
		{
			return this.page;
		}

		public void SetState(PdfPage4 P_0)
		{
			this.page = P_0;
		}
	}
