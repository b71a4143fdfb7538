/*
 * Starts external command-line tools with redirected output and no window, and reports their exit
 * code, their combined text or their error stream. Also offers clock, memory and environment
 * helpers. Every run goes through ConfigureProcessWithDirectory, which gets the executable and
 * argument string from ResolveCommand. Then come Start, a read of the redirected streams and
 * WaitForExit, all inside a using block that disposes the Process.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

internal sealed class ProcessRunner
{
    public static long GetMillisecondStamp()
    {
        // Adds Environment.TickCount milliseconds to the current local time expressed in
        // milliseconds.
        return (DateTime.Now.Ticks / 10000L) + Environment.TickCount;
    }
    public static long GetTickStamp()
    {
        return (DateTime.Now.Ticks) + Environment.TickCount;
    }
    public static int GetCompactStamp()
    {
        // The (int) cast keeps only the low 32 bits of the tick count, and the sum wraps in
        // unchecked arithmetic, so the result may be negative.
        return (int)(DateTime.Now.Ticks) + Environment.TickCount;
    }
    public static long GetCurrentMillis()
    {
        return DateTime.Now.Ticks / 10000L;
    }
    public static long GetManagedMemory()
    {
        return GC.GetTotalMemory(false);
    }
    public static string GetEnvironmentVariable(string variable) { return Environment.GetEnvironmentVariable(variable); }
    public static bool RunSucceeded(string app, string cargs)
    {
        return RunSucceeded(app, cargs, null);
    }
    public static bool RunSucceeded(string app, string cargs, string wDir)
    {
        // Success means an exit code of exactly 0.
        return (RunProcessExitCode(app, cargs, wDir) == 0);
    }
    public static int RunCommand(string app, string cargs)
    {
        return RunProcessExitCode(app, cargs, null);
    }
    public static int RunProcessExitCode(string app, string cargs, string wDir)
    {
        using (Process proc = new Process())
        {
            Process p = proc;
            string exe = app;
            string args = cargs;
            string dir = wDir;
            ConfigureProcessWithDirectory(p, exe, args, dir);
            p.Start();
            string output = ReadAllOutput(p);
            // The combined text is collected before WaitForExit and echoed to the console; only
            // the exit code is returned.
            Console.WriteLine(output);
            p.WaitForExit();
            return p.ExitCode;
        }
    }
    public static string RunCommandOutput(string app, string cargs)
    {
        using (Process proc = new Process())
        {
            Process p = proc;
            string exe = app;
            string args = cargs;
            string dir = null;
            ConfigureProcessWithDirectory(p, exe, args, dir);
            p.Start();
            string output = ReadAllOutput(p);
            p.WaitForExit();
            return output;
        }
    }
    public static StringBuilder RunCommandBuilder(string app, string cargs)
    {
        using (Process proc = new Process())
        {
            Process p = proc;
            string exe = app;
            string args = cargs;
            string dir = null;
            ConfigureProcessWithDirectory(p, exe, args, dir);
            p.Start();
            // Only the error stream is returned, and it is also echoed to the console; standard
            // output is drained and dropped.
            var errors = ReadAllError(p);
            Console.Out.WriteLine(errors.ToString());
            p.WaitForExit();
            return errors;
        }
    }
    internal static void ConfigureProcess(Process p, string app, string cargs)
    {
        ConfigureProcessWithDirectory(p, app, cargs, null);
    }
    internal static void ConfigureProcessWithDirectory(Process p, string app, string cargs, string wDir)
    {
        string[] cmds = ResolveCommand(app, cargs);
        p.StartInfo = new ProcessStartInfo(cmds[0], cmds[1]);
        // UseShellExecute must be false for the stream redirections to work. A null wDir leaves
        // the child in the current directory.
        p.StartInfo.UseShellExecute = false;
        p.StartInfo.RedirectStandardOutput = true;
        p.StartInfo.RedirectStandardError = true;
        p.StartInfo.CreateNoWindow = true;
        p.StartInfo.WorkingDirectory = wDir;
    }
    internal static string[] ResolveCommand(string app, string cargs)
    {
        bool hasApp;
        try
        {
            // FileInfo throws on malformed paths, and that case is treated the same as a missing
            // file.
            hasApp = new FileInfo(app).Exists;
        }
        catch (Exception)
        {
            hasApp = false;
        }
        if (!hasApp)
        {
            return ParseCommandLine(app, cargs);
        }
        // An existing file runs as given, with single quotes in cargs turned into double quotes,
        // so 'a b' becomes "a b".
        return new string[] { app, cargs.Replace('\'', '"') };
    }
    /// <summary>
    /// Splits cmd with a fixed regex. The first match, trimmed, is the executable. The remaining
    /// matches are joined in order, followed by a fixed separator and cargs. When nothing matches,
    /// both entries stay empty.
    /// </summary>
    internal static string[] ParseCommandLine(string cmd, string cargs)
    {
        Regex extract = new Regex(StringTable.qdu(-1702978755));
        MatchCollection mc = extract.Matches(cmd);
        string app = string.Empty;
        string args = string.Empty;
        if (mc.Count > 0)
        {
            app = mc[0].Value.Trim();
            for (int i = 1; i < mc.Count; i++)
            {
                Match m = mc[i];
                args += m.Value;
            }
            args = args + StringTable.qdu(-1703176974) + cargs;
            args = args.Replace('\'', '"').Trim();
        }
        return new string[] { app, args };
    }
    /// <summary>
    /// Reads both streams until the process has exited, then returns standard output, a fixed
    /// separator and standard error as one string.
    /// </summary>
    internal static string ReadAllOutput(Process proc)
    {
        StringBuilder output = new StringBuilder();
        StringBuilder err = new StringBuilder();
        do
        {
            var errTask = proc.StandardError.ReadToEndAsync();
            output.Append(proc.StandardOutput.ReadToEnd());
            err.Append(errTask.Result);
        }
        while (!proc.HasExited);
        return output.ToString() + StringTable.qdu(-1703382927) + err.ToString();
    }
    internal static StringBuilder ReadAllError(Process proc)
    {
        StringBuilder err = new StringBuilder();
        var outTask = proc.StandardOutput.ReadToEndAsync();
        do
        {
            err.Append(proc.StandardError.ReadToEnd());
        }
        while (!proc.HasExited);
        return err;
    }
}
