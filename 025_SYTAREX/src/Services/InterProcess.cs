using System;
using System.Reflection;
using System.ServiceModel;

namespace SYTAREX.Services {
  public static class InterProcess {

    public static ServiceHost CreateNetServiceHost(Type serviceType, string host = "localhost") {
      string address = NetPipeBase(host);
      ServiceHost Host = new ServiceHost(serviceType, new Uri(address));
      // The endpoint sits at the relative address "IPC" under the base, giving the same URI that
      // NetPipeUri builds for clients.
      Host.AddServiceEndpoint(typeof(INetPipeMessage), new NetNamedPipeBinding(), NetPipeAddress());

      return Host;
    }

    public static string NetPipeAddress() {
      return "IPC";
    }

    public static string NetPipeBase(string host = "localhost") {
      // The pipe name comes from the entry assembly, so only instances of the same executable find
      // each other.
      string appName = System.Reflection.Assembly.GetEntryAssembly().GetName().Name;

      // A debugger-attached instance gets its own pipe and never answers, or is found by, a normal
      // instance.
      if (System.Diagnostics.Debugger.IsAttached)
        appName += ".debug";

      return "net.pipe://" + host + "/" + appName;
    }


    /// <summary>
    /// Test function that checks whether the IPC handler is active. It's used for detecting whether
    /// the Editor is already loaded when opening a .QSC file.
    /// </summary>
    /// <param name="host">Host on which to look for an existing instance</param>
    /// <returns>true or false by default</returns>
    public static bool NetPipeExists(string host = "localhost") {
      // *** Send a Noop request which simply ignores the request
      // *** but succeeds and allows us to detect pping pong style
      return SendNetPipeMessage("test", host);
    }

    public static string NetPipeUri(string host = "localhost") {
      return NetPipeBase(host) + "/" + NetPipeAddress();
    }


    public static bool SendNetPipeMessage(string query, string host = "localhost") {
      ChannelFactory<INetPipeMessage> Channel = null;
      try {
        string Address = NetPipeUri(host);
        Channel = new ChannelFactory<INetPipeMessage>(
          new NetNamedPipeBinding(),
          new EndpointAddress(Address));

        INetPipeMessage IPC = Channel.CreateChannel();
        // Any failure to reach the pipe ends up in the catch, which is read as "no instance
        // running".
        IPC.SendMessage(query);
        Channel.Close();
      } catch (Exception)
      // *** Not running - NetName Pipe not available
      {
        if (Channel != null)
          Channel.Abort();
        return false;
      }


      return true;
    }


  }
}
