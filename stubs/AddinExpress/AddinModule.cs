// Stand-in for Add-in Express's add-in module (AddinExpress.MSO.ADXAddinModule) and its Outlook
// application events. The host (OutlookHost) makes the module, hands it the Outlook application
// and raises its events in the order Outlook does: initialize, start-up complete, then the events of
// the explorer and inspector windows, and begin-shutdown when Outlook closes.
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using Microsoft.Win32;

[assembly: InternalsVisibleTo("OutlookHost")]

namespace AddinExpress.MSO
{
    public enum ADXOfficeHostApp { ohaOutlook = 8 }

    public class ADXAddinModule : Component
    {
        private static ADXAddinModule current;

        public ADXAddinModule() { current = this; }

        public static ADXAddinModule CurrentInstance => current;

        /// <summary>The host's Application object.</summary>
        public object HostApplication { get; internal set; }

        public string AddinName { get; set; }
        public string Description { get; set; }
        public bool DisplayAlerts { get; set; }
        public ADXOfficeHostApp SupportedApps { get; set; }

        public event EventHandler AddinInitialize;
        public event EventHandler AddinStartupComplete;
        public event EventHandler AddinBeginShutdown;
        public event ADXTaskPaneAfterShow_EventHandler OnTaskPaneAfterShow;

        public virtual IContainer GetContainer() => null;
        public virtual void UninstallControls() { }

        internal void RaiseAddinInitialize() => AddinInitialize?.Invoke(this, EventArgs.Empty);
        internal void RaiseAddinStartupComplete() => AddinStartupComplete?.Invoke(this, EventArgs.Empty);
        internal void RaiseAddinBeginShutdown() => AddinBeginShutdown?.Invoke(this, EventArgs.Empty);

        /// <summary>Registers the add-in with Outlook: the key of its ProgId under Outlook's add-ins,
        /// loaded at start, with the assembly that holds it.</summary>
        public static void ADXRegister(Type t)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(AddinsKey(t)))
            {
                key.SetValue("LoadBehavior", 3);
                key.SetValue("Assembly", t.Assembly.Location);
            }
        }

        public static void ADXUnregister(Type t) => Registry.CurrentUser.DeleteSubKeyTree(AddinsKey(t), false);

        private static string AddinsKey(Type t) =>
            @"Software\Microsoft\Office\Outlook\Addins\" + System.Runtime.InteropServices.Marshal.GenerateProgIdForType(t);
    }

    public delegate void ADXTaskPaneAfterShow_EventHandler(object sender, ADXTaskPane.ADXCustomTaskPaneInstance instance);

    /// <summary>Task panes are not shown by this host; the type names the event's argument.</summary>
    public class ADXTaskPane
    {
        public class ADXCustomTaskPaneInstance { }
    }

    public delegate void ADXOlExplorer_EventHandler(object sender, object explorer);
    public delegate void ADXOlInspector_EventHandler(object sender, object inspector, string folderName);
    public delegate void ADXOlItemSend_EventHandler(object sender, ADXOlItemSendEventArgs e);

    public class ADXOlItemSendEventArgs : EventArgs
    {
        internal ADXOlItemSendEventArgs(object item) { Item = item; }
        public object Item { get; }
        public bool Cancel { get; set; }
    }

    /// <summary>The events of Outlook's application, explorers and inspectors.</summary>
    public class ADXOutlookAppEvents : Component
    {
        public ADXOutlookAppEvents(IContainer container) { container?.Add(this); }

        public event ADXOlExplorer_EventHandler ExplorerActivate;
        public event ADXOlExplorer_EventHandler ExplorerSelectionChange;
        public event ADXOlExplorer_EventHandler ExplorerClose;
        public event ADXOlInspector_EventHandler NewInspector;
        public event ADXOlInspector_EventHandler InspectorClose;
        public event ADXOlItemSend_EventHandler ItemSend;

        internal void RaiseExplorerActivate(object explorer) => ExplorerActivate?.Invoke(this, explorer);
        internal void RaiseExplorerSelectionChange(object explorer) => ExplorerSelectionChange?.Invoke(this, explorer);
        internal void RaiseExplorerClose(object explorer) => ExplorerClose?.Invoke(this, explorer);
        internal void RaiseNewInspector(object inspector, string folderName) => NewInspector?.Invoke(this, inspector, folderName);
        internal void RaiseInspectorClose(object inspector, string folderName) => InspectorClose?.Invoke(this, inspector, folderName);

        internal bool RaiseItemSend(object item)
        {
            var e = new ADXOlItemSendEventArgs(item);
            ItemSend?.Invoke(this, e);
            return !e.Cancel;
        }
    }

    /// <summary>The events of one Outlook item; a derived class overrides what it handles.</summary>
    public class ADXOutlookItemEvents
    {
        public ADXOutlookItemEvents(ADXAddinModule module) { Module = module; }

        public ADXAddinModule Module { get; }
        public object ItemObj { get; private set; }

        public void ConnectTo(object item, bool eventsOnly) => ItemObj = item;
        public void RemoveConnection() => ItemObj = null;
    }
}
