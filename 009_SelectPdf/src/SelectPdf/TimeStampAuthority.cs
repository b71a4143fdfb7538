/*
 * Stores time-stamp server settings in one HttpPostClient created from the server URI. Each
 * property reads or writes that client directly.
 */
using System;
using System.Diagnostics;

namespace SelectPdf
{
	public class TimeStampAuthority
	{
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private HttpPostClient data;

		public TimeStampAuthority(Uri tsaServer)
		{
			this.data = new HttpPostClient(tsaServer);
		}

		public Uri Server
		{
			get { return data.Endpoint(); }
			set { data.Endpoint(value); }
		}

		public string UserName
		{
			get { return data.UserName(); }
			set { data.UserName(value); }
		}

		public string Password
		{
			get { return data.Password(); }
			set { data.Password(value); }
		}

		public int TimeOut
		{
			get { return data.TimeoutSeconds(); }
			set { data.TimeoutSeconds(value); }
		}

		/// <summary>
		/// Returns the same client instance, so later property changes also apply to it.
		/// </summary>
		internal HttpPostClient GetClient()
		{
			return data;
		}
	}
}
