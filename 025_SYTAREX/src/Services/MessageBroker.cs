using SYTAREX.Extensions;
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Windows.Forms;

namespace SYTAREX.Services {

  /// <summary>
  /// Event argument class to contain a UUIDList object which is used to pass UUID values
  /// and associated data around so that Item lookups can be performed by either SKU or
  /// UUID.
  ///
  /// <seealso>Class SYTAREX.Services.EvUUIDList</seealso>
  /// </summary>
  public class UUIDListEventArgs : EventArgs {
    private UUIDList _list = new UUIDList();

    /// <summary>
    /// Constructor for the event argument class
    /// </summary>
    /// <param name="list">A UUIDList that contains one or more UUIDItems to select</param>
    public UUIDListEventArgs(UUIDList list) {
      _list = list;
    }

    /// <summary>
    /// Constructor that creates a UUIDList based on the UUID passed.
    /// </summary>
    /// <param name="UUID">One of more UUID keys separated by commas.</param>
    public UUIDListEventArgs(string UUID) {
      // The whole string goes into the list as one entry and is not split here.
      _list = new UUIDList(new string[] { UUID });
    }

    /// <summary>
    /// Contains values parsed a UUID list object.
    /// </summary>
    public UUIDList UUIDList {
      get { return _list; }
      set { _list = value; }
    }

  }


  /// <summary>
  /// Global Message broker that routes messages to various objects that request it.
  /// Messages are intercepted in MainFormPlugin.cs in the Form's MessageBroker_StatusMessage
  /// function.
  /// </summary>
  public class MessageBroker {
    public delegate string ComponentMessageHandler(object sender, string message, EventArgs args);

    public delegate void DiagLogEventHandler(string Text);

    public delegate Form GetParentFormHandler();

    public delegate void ProgressHandler(int Percent);

    public delegate void StatusMessageHandler(string Message);

    public Form ParentForm {
      get { return GetParentForm?.Invoke(); }
    }

    public bool EnableCommandLogging { get; set; } = true;


    public void SendComponentMessageQuickFind(object sender, string Key) {
      if (ComponentMessage != null)
        ComponentMessage(sender, "DoQuickFind", new SecondaryKeyEventArgs(Key));
    }


    public void SendComponentMessage(object sender, string message, EventArgs args = null) {
      // A null sender drops the message silently, unlike SendComponentMessageQuickFind.
      if (ComponentMessage == null || sender == null) {
        return;
      }

      ComponentMessage(sender, message, args);
    }

    public void SendStatusMessage(string Format, params object[] Args) {
      SendStatusMessage(string.Format(Format, Args));
    }

    public void SendStatusMessage(string Message = "") {
      StatusMessage?.Invoke(Message);
    }

    /// <summary>
    /// Passed an integer value sends a Progress message to implementors.
    /// </summary>
    /// <param name="Percent"></param>
    public void SendProgressMessage(int Percent) {
      // Only the upper bound is clamped; negative values pass through to handlers.
      if (Percent > 100)
        Percent = 100;

      // *** Update the progress
      ProgressMessage?.Invoke(Percent);
    }

    public void SendProgressMessage(DataRow row) {
      // Rows are 0-based, so the last of 10 rows reports 90 percent, never 100.
      float item = (float)row.Table.Rows.IndexOf(row);
      float count = row.Table.Rows.Count;
      SendProgressMessage(item, count);
    }

    public void SendProgressMessage(float item, float ofMax) {
      // *** Update the progress
      SendProgressMessage(item / ofMax);
    }

    public void SendProgressMessage(float Percent) {
      // This overload takes a fraction from 0 to 1, so 0.5 is sent as 50.
      if (Percent > 1)
        Percent = 1;

      // *** Update the progress
      ProgressMessage?.Invoke((int)(Percent * 100));
    }


    /// <summary>
    /// Adds an event to the message bar which by default is shown on the task bar.
    /// Various components determine what type of message bar is presented.
    /// </summary>
    /// <param name="Message"></param>
    public void AddMessageBar(string Message) {
      BarMessage?.Invoke(Message);
    }

    public void DiagLog(SqlCommand cmd) {
      if (!EnableCommandLogging) {
        return;
      }

      StringBuilder sb = new StringBuilder();
      sb.AppendLine(cmd.CommandText);
      foreach (SqlParameter parm in cmd.Parameters) {
        sb.AppendLine(string.Format("   {0} = {1}", parm.ParameterName, parm.Value));
      }

      // Command logging is sent at Information level, so the global level still decides whether it
      // appears.
      DiagLog(DiagLogLevel.Information, sb.ToString().TrimCRLF());
    }

    /// <summary>
    /// Sends a message out using an encapsulated String.Format command
    /// </summary>
    /// <param name="Format">Format String</param>
    /// <param name="Args">Arguments of the object</param>
    public void DiagLog(DiagLogLevel level, string Format, params object[] Args) {
      DiagLog(level, string.Format(Format, Args));
    }

    /// <summary>
    /// If there is a debug log handler hooked up will raise the message and send
    /// configured text back. Text has to be simple, but can include embedded carriage
    /// returns and line feeds.
    /// </summary>
    /// <param name="Text"></param>
    public void DiagLog(DiagLogLevel level, string Text) {
      // A message goes out only when its level is at or below the global DiagLogLevel.
      if (level <= GlobalUnits.DiagLogLevel && raiseMessage) {
        DiagLogEvent?.Invoke(Text ?? "");
      }
    }

    public void DiagLogExecutionTime(TimeSpan time, string operation = "") {
      if (!EnableCommandLogging) {
        return;
      }

      // TotalMinutes includes hours, so 1h 5m prints as "65"; the fraction is truncated, so 1m 40s
      // prints "01" minutes.
      string s = string.Format("{0} - Execution Time: {1:00}:{2:00}:{3:0000}\r\n",
        operation, (long)time.TotalMinutes, time.Seconds, time.Milliseconds);

      DiagLog(DiagLogLevel.Debugging, s);
    }

    public void DiagLogError(Exception err, string Caption = "") {
      // The exception is recorded globally even when the level filter suppresses the log text.
      GlobalUnits.LastException = err;

      if (!string.IsNullOrEmpty(Caption)) {
        DiagLog(DiagLogLevel.Error, "ERROR : " + Caption);
        DiagLog(DiagLogLevel.Error, "        " + err.Message);
      } else {
        DiagLog(DiagLogLevel.Error, "ERROR : " + err.Message);
      }
    }

    private bool raiseMessage = true;


    public event DiagLogEventHandler DiagLogEvent;

    public event DiagLogEventHandler DiagLogExecutionTimeEvent;

    public event StatusMessageHandler StatusMessage;

    public event StatusMessageHandler BarMessage;

    public event ProgressHandler ProgressMessage;

    public event ComponentMessageHandler ComponentMessage;

    public event GetParentFormHandler GetParentForm;

    protected virtual void OnDiagLogExecutionTimeEvent(string Text) {
      DiagLogExecutionTimeEvent?.Invoke(Text);
    }
  }

  public class SecondaryKeyEventArgs : EventArgs {
    public string Key;

    public SecondaryKeyEventArgs(string Key) {
      this.Key = Key;
    }
  }
}
