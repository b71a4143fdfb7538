/*
 * Plain settings holder for a network proxy: host name, port, credentials and proxy kind, with the
 * kind starting at NetworkProxyType.None.
 */
using System.Runtime.CompilerServices;
using System;


namespace SelectPdf
{
	public class HtmlToPdfProxyOptions
	{
		public string HostName {get; set;}

		public string Password {get; set;}

		public int PortNumber {get; set;}

		public NetworkProxyType Type {get; set;} = NetworkProxyType.None;

		public string Username {get; set;}
	}
}
