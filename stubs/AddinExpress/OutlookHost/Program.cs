// Stand-in for Outlook as the host of an Add-in Express add-in. It loads the add-in module from its
// assembly as Outlook loads a registered add-in, hands it Outlook's Application (the Office
// stand-in, whose explorer shows the folders and mails of its mail store on disk) and raises its
// start events; then it plays the user, one command per argument, on Outlook's thread; last it
// raises the shutdown events. Dialogs that the add-in opens are answered as the commands say;
// any other window is printed, and a message box or dialog nobody answers is closed.

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using AddinExpress.MSO;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace OutlookHost
{
    internal static class Program
    {
        private static ADXAddinModule module;
        private static ADXOutlookAppEvents appEvents;
        private static Outlook.Application outlook;
        private static Outlook.Explorer explorer;
        private static Dictionary<ADXRibbonControl, string> names;
        private static readonly List<string[]> answers = new List<string[]>();
        private static readonly Dictionary<Form, DateTime> windows = new Dictionary<Form, DateTime>();
        private static int exitCode;

        private const string Usage = @"Usage: OutlookHost.exe <add-in.dll> [command]...
  folder <path>            shows the store's folder (Inbox, Inbox/Sub) in the explorer
  select <n>[,<n>...]|all  selects mails of the shown folder by their place (from 1)
  open <n>                 opens that mail in its own window (inspector)
  close                    closes the opened mail's window
  ribbon                   lists the ribbon: type, name, caption, hidden
  click <name|id>          clicks a ribbon control as the user would
  choose <name|id> <n>     picks entry n (from 0) of a drop-down
  answer <window> [<control>=<value>]... [press=<button>]
                           fills the next window whose title or type holds <window> and presses
                           a button; file=<path> types a file dialog's name and saves or opens,
                           node=<path> picks a folder of a folder dialog, text=<value> fills the
                           first text box
  deliver <mail file> <folder>      a mail arrives in a folder of the store
  wait <file or pattern> [seconds] [text]  waits until the file is written (and holds the text)
  sleep <milliseconds>";

        [STAThread]
        private static int Main(string[] args)
        {
            if (args.Length == 0)
            {
                Console.Error.WriteLine(Usage);
                return 2;
            }
            outlook = new Outlook.Application();
            explorer = outlook.ActiveExplorer();
            Type moduleType = Assembly.LoadFrom(args[0]).GetExportedTypes().First(type => typeof(ADXAddinModule).IsAssignableFrom(type));
            module = (ADXAddinModule)Activator.CreateInstance(moduleType);
            module.HostApplication = outlook;
            IContainer container = module.GetContainer();
            appEvents = container.Components.OfType<ADXOutlookAppEvents>().FirstOrDefault();
            names = moduleType.GetProperties(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic)
                .Where(property => typeof(ADXRibbonControl).IsAssignableFrom(property.PropertyType) && property.GetIndexParameters().Length == 0)
                .Select(property => new { property.Name, Control = (ADXRibbonControl)property.GetValue(module) })
                .Where(entry => entry.Control != null).GroupBy(entry => entry.Control).ToDictionary(group => group.Key, group => group.First().Name);

            var answerTimer = new System.Windows.Forms.Timer { Interval = 200 };
            answerTimer.Tick += (sender, e) => AnswerWindows();
            answerTimer.Start();

            module.RaiseAddinInitialize();
            module.RaiseAddinStartupComplete();
            appEvents?.RaiseExplorerActivate(explorer);
            Pump(1500);
            foreach (string command in args.Skip(1))
            {
                Console.WriteLine("> " + command);
                try
                {
                    Run(Split(command));
                }
                catch (Exception e) when (!(e is OutOfMemoryException))
                {
                    Console.WriteLine("error: " + (e.InnerException ?? e).Message);
                    exitCode = 1;
                    break;
                }
                Pump(200);
            }
            appEvents?.RaiseExplorerClose(explorer);
            module.RaiseAddinBeginShutdown();
            Console.WriteLine("closed");
            Console.Out.Flush();
            Environment.Exit(exitCode);
            return exitCode;
        }

        private static void Run(string[] words)
        {
            switch (words[0])
            {
                case "folder":
                    explorer.CurrentFolder = Folder(words[1]);
                    explorer.Activate();
                    appEvents?.RaiseExplorerActivate(explorer);
                    appEvents?.RaiseExplorerSelectionChange(explorer);
                    break;
                case "select":
                    explorer.ClearSelection();
                    Outlook.Items items = explorer.CurrentFolder.Items;
                    IEnumerable<int> places = words[1] == "all" ? Enumerable.Range(1, items.Count) : words[1].Split(',').Select(int.Parse);
                    foreach (int place in places) explorer.AddToSelection(items[place]);
                    explorer.Activate();
                    appEvents?.RaiseExplorerSelectionChange(explorer);
                    break;
                case "open":
                    var mail = (Outlook.MailItem)explorer.CurrentFolder.Items[int.Parse(words[1])];
                    mail.Display();
                    appEvents?.RaiseNewInspector(outlook.ActiveInspector(), explorer.CurrentFolder.Name);
                    break;
                case "close":
                    Outlook.Inspector inspector = outlook.ActiveInspector();
                    appEvents?.RaiseInspectorClose(inspector, explorer.CurrentFolder.Name);
                    inspector.Close();
                    explorer.Activate();
                    break;
                case "ribbon":
                    foreach (ADXRibbonControl control in names.Keys.Where(control => control.Parent == null && control.Controls.Count > 0))
                        List(control, 0);
                    break;
                case "click":
                    var button = Control(words[1]) as ADXRibbonButton ?? throw new ArgumentException(words[1] + " is not a button");
                    if (!button.HasClickHandler) Console.WriteLine("note: " + words[1] + " has no click handler");
                    button.RaiseClick(new RibbonControl(button, Context(button)));
                    break;
                case "choose":
                    var dropDown = Control(words[1]) as ADXRibbonDropDown ?? throw new ArgumentException(words[1] + " is not a drop-down");
                    dropDown.RaiseAction(new RibbonControl(dropDown, Context(dropDown)), int.Parse(words[2]));
                    break;
                case "answer":
                    answers.Add(words.Skip(1).ToArray());
                    break;
                case "deliver":
                    File.Copy(words[1], Path.Combine(Folder(words[2]).Directory, Path.GetFileName(words[1])), true);
                    break;
                case "wait":
                    WaitForFile(words[1], words.Length > 2 ? int.Parse(words[2]) : 120, words.Length > 3 ? words[3] : null);
                    break;
                case "sleep":
                    Pump(int.Parse(words[1]));
                    break;
                default:
                    throw new ArgumentException("unknown command " + words[0]);
            }
        }

        /// <summary>A folder of the store by its path below the store ("Inbox/Sub").</summary>
        private static Outlook.MAPIFolder Folder(string path)
        {
            Outlook.MAPIFolder folder = outlook.GetNamespace("MAPI").Folders[1];
            foreach (string name in path.Split('/', '\\').Where(name => name != "")) folder = folder.Folders[name];
            return folder;
        }

        /// <summary>A ribbon control by its name in the module or its Id; it must be shown.</summary>
        private static ADXRibbonControl Control(string key)
        {
            ADXRibbonControl control = names.FirstOrDefault(entry => entry.Value == key || entry.Key.Id == key).Key
                ?? throw new ArgumentException("no ribbon control " + key);
            for (ADXRibbonControl shown = control; shown != null; shown = shown.Parent)
                if (!shown.Visible) throw new InvalidOperationException(key + " is hidden");
            return control;
        }

        /// <summary>What Outlook hands a callback: in a folder's context menu the folder, on the
        /// explorer's ribbon and menus the explorer, on an item window's ribbon that window.</summary>
        private static object Context(ADXRibbonControl control)
        {
            ADXRibbonControl root = control;
            while (root.Parent != null) root = root.Parent;
            if (root is ADXRibbonContextMenu menu && menu.ContextMenuNames.Any(name => name.EndsWith("ContextMenuFolder")))
                return explorer.CurrentFolder;
            if ((root.Ribbons & ADXRibbons.msrOutlookExplorer) != 0) return explorer;
            return outlook.ActiveInspector();
        }

        private static void List(ADXRibbonControl control, int depth)
        {
            Console.WriteLine(new string(' ', depth * 2) + control.GetType().Name.Substring(3) + " " + names[control] +
                (string.IsNullOrEmpty(control.Caption) ? "" : " \"" + control.Caption + "\"") + (control.Visible ? "" : " (hidden)"));
            foreach (ADXRibbonControl child in control.Controls) List(child, depth + 1);
        }

        /// <summary>Words split at spaces; "..." keeps spaces in one word.</summary>
        private static string[] Split(string command)
        {
            var words = new List<string>();
            var word = new System.Text.StringBuilder();
            bool quoted = false, any = false;
            foreach (char c in command)
            {
                if (c == '"') { quoted = !quoted; any = true; }
                else if (c == ' ' && !quoted) { if (any) words.Add(word.ToString()); word.Clear(); any = false; }
                else { word.Append(c); any = true; }
            }
            if (any) words.Add(word.ToString());
            return words.ToArray();
        }

        private static void Pump(int milliseconds)
        {
            DateTime end = DateTime.Now.AddMilliseconds(milliseconds);
            while (DateTime.Now < end)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
        }

        /// <summary>Waits until the file (or one matching the pattern) exists, stops growing and, when
        /// asked, holds the text.</summary>
        private static void WaitForFile(string pattern, int seconds, string text)
        {
            string folder = Path.GetDirectoryName(pattern), name = Path.GetFileName(pattern);
            DateTime end = DateTime.Now.AddSeconds(seconds);
            long size = -1;
            while (DateTime.Now < end)
            {
                string found = Directory.Exists(folder) ? Directory.GetFiles(folder, name).FirstOrDefault() : null;
                if (found != null)
                {
                    long now = new FileInfo(found).Length;
                    if (now > 0 && now == size && (text == null || File.ReadAllText(found).Contains(text)))
                    {
                        Console.WriteLine("written: " + found);
                        return;
                    }
                    size = now;
                }
                Pump(500);
            }
            throw new TimeoutException(pattern + " was not written in " + seconds + " s");
        }

        /// <summary>Prints each new window; fills the next answered one; closes a message box or
        /// dialog that is left unanswered, once no dialog over it keeps it disabled.</summary>
        private static void AnswerWindows()
        {
            foreach (Form form in Application.OpenForms.Cast<Form>().Where(form => form.Visible).ToList())
            {
                if (windows.TryGetValue(form, out DateTime closing) && closing == DateTime.MaxValue) continue;
                if (!windows.ContainsKey(form))
                {
                    windows[form] = DateTime.Now;
                    Console.WriteLine("window: " + form.Text + Message(form));
                }
                string[] answer = answers.FirstOrDefault(words => form.Text.IndexOf(words[0], StringComparison.OrdinalIgnoreCase) >= 0 || form.GetType().Name.IndexOf(words[0], StringComparison.OrdinalIgnoreCase) >= 0);
                if (answer != null)
                {
                    // Filled from the message loop, not from the timer, which doesn't tick again
                    // while a dialog that the filling opens is shown.
                    answers.Remove(answer);
                    windows[form] = DateTime.MaxValue;
                    form.BeginInvoke(new Action(() => Fill(form, answer.Skip(1))));
                }
                else if (form.Modal && form.Enabled && DateTime.Now - windows[form] > TimeSpan.FromSeconds(3))
                {
                    windows[form] = DateTime.MaxValue;
                    Console.WriteLine("closed unanswered: " + form.Text);
                    Button ok = Buttons(form).FirstOrDefault(button => button.DialogResult == DialogResult.OK);
                    form.BeginInvoke(new Action(() => { if (ok != null) ok.PerformClick(); else form.Close(); }));
                }
            }
            foreach (Form gone in windows.Keys.Where(form => !form.Visible).ToList()) windows.Remove(gone);
        }

        /// <summary>The text of a message box, an error report, or else the window's labels.</summary>
        private static string Message(Form form)
        {
            FieldInfo text = form.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
            if (text != null) return ": " + text.GetValue(form);
            TextBox report = All(form).OfType<TextBox>().FirstOrDefault(box => box.ReadOnly && box.Multiline);
            if (report != null) return ": " + report.Text;
            string labels = string.Join(" | ", All(form).OfType<Label>().Where(label => label.Visible && label.Text.Trim() != "").Select(label => label.Text.Trim()));
            return labels == "" ? "" : ": " + labels;
        }

        private static void Fill(Form form, IEnumerable<string> settings)
        {
            try
            {
                foreach (string setting in settings) Set(form, setting);
            }
            catch (Exception e) when (!(e is OutOfMemoryException))
            {
                Console.WriteLine("error: " + e.Message);
                exitCode = 1;
                form.Close();
            }
        }

        private static void Set(Form form, string setting)
        {
            int equals = setting.IndexOf('=');
            string key = setting.Substring(0, equals), value = setting.Substring(equals + 1);
            if (key == "press")
            {
                Button button = Buttons(form).FirstOrDefault(b => b.Name == value || b.Text.Replace("&", "") == value)
                    ?? throw new ArgumentException(form.Text + " has no button " + value);
                Console.WriteLine("pressed: " + form.Text + " " + value);
                button.PerformClick();
                if (form.Visible) Console.WriteLine("window: " + form.Text + Message(form));
            }
            else if (key == "file" || key == "text")
            {
                Control box = All(form).FirstOrDefault(control => control.Visible && control is ComboBox combo && combo.DropDownStyle != ComboBoxStyle.DropDownList)
                    ?? All(form).First(control => control.Visible && control is TextBox);
                box.Text = value;
                if (key == "file") Buttons(form).First(b => new[] { "Save", "Open", "OK" }.Contains(b.Text.Replace("&", ""))).PerformClick();
            }
            else if (key == "node")
            {
                // A folder dialog's tree holds the file system under My Computer, at the node "/".
                TreeView tree = All(form).OfType<TreeView>().First();
                TreeNode node = tree.Nodes[0].Nodes.Cast<TreeNode>().First(child => (string)child.Tag == "MyComputer://");
                node.Expand();
                node = node.Nodes.Cast<TreeNode>().First(child => (string)child.Tag == "/");
                foreach (string name in value.Split('/').Where(name => name != ""))
                {
                    node.Expand();
                    node = node.Nodes.Cast<TreeNode>().FirstOrDefault(child => child.Text == name)
                        ?? throw new ArgumentException(node.Text + " has no folder " + name + ": " + string.Join(", ", node.Nodes.Cast<TreeNode>().Select(child => child.Text)));
                }
                tree.SelectedNode = node;
            }
            else
            {
                Control control = All(form).FirstOrDefault(c => c.Name == key) ?? throw new ArgumentException(form.Text + " has no control " + key);
                if (control is CheckBox check)
                    check.Checked = bool.Parse(value);
                else if (control is RadioButton option)
                    option.Checked = bool.Parse(value);
                else if (control is ListControl list && value.StartsWith("#"))
                    list.SelectedIndex = int.Parse(value.Substring(1));
                else
                    control.Text = value;
            }
        }

        private static IEnumerable<Control> All(Control parent) =>
            parent.Controls.Cast<Control>().SelectMany(child => new[] { child }.Concat(All(child)));

        private static IEnumerable<Button> Buttons(Form form) => All(form).OfType<Button>();

        /// <summary>The control the user acted on, with the window or folder it was in.</summary>
        private sealed class RibbonControl : IRibbonControl
        {
            public RibbonControl(ADXRibbonControl control, object context)
            {
                Id = control.Id;
                Context = context;
            }

            public object Context { get; }
            public string Id { get; }
        }
    }
}
