/*
 * Holds the path of an external command, taken from the constructor or from an environment
 * variable, and checks it before use. SendNotificationTo checks that the directory exists, builds
 * a quoted argument line with escaped values, runs the command and throws if the run does not
 * succeed.
 */
using System;
using System.Text;

sealed partial class EmailSender
{
    private string serverAddress;

    public EmailSender(string serverAddress)
    {
        this.serverAddress = serverAddress;

        if (null == this.serverAddress)
        {
            // Used only when no path is passed in.
            this.serverAddress = ProcessRunner.GetEnvironmentVariable("icm.profile.repository");
            if (null == this.serverAddress)
                this.serverAddress = ProcessRunner.GetEnvironmentVariable("icm.profile.repository");
        }

        // The check runs after the fallback, so a value from the environment must also pass.
        if (!StringValidator.gaf(this.serverAddress, "repository"))
            throw new ArgumentException("You must provide a correct repository path!");
    }

    public string GetServerAddress()
    {
        return serverAddress;
    }

    public void SendNotification(string name, string directory, string fileName)
    {
        SendNotificationTo(name, directory, fileName, null);
    }

    public void SendNotificationTo(string name, string directory, string fileName, string prefix)
    {
        // The directory must exist before anything is run.
        if (!FileUtil.DirectoryExists(directory))
            throw new ArgumentException("The section directory 'suffix' for the '@name' section is invalid!".Replace("@name", name));

        // A prefix becomes a quoted argument followed by a space. Without a prefix, nothing is
        // added.
        prefix = prefix == null ? string.Empty : "\"@prefix\" ".Replace("@prefix", EscapeArgument(prefix));

        // Directory and file name are joined with no separator added, so the directory must
        // already end with one.
        string arguments = MessageFormatter.abzr("{0}\"{1}\" \"{2}\"",
            new object[] { prefix, EscapeArgument(string.Concat(directory, fileName)), EscapeArgument(name) });

        if (!ProcessRunner.RunSucceeded(serverAddress, arguments))
        {
            throw new SendFailedException(("The profile name for the '@name' section " +
            "cannot be resolved!").Replace("@name", name));
        }
    }

    /// <summary>
    /// Escapes one value for a double-quoted command-line argument. Backslashes before a quote are
    /// doubled and one more is added, so a\"b becomes a\\\"b. Trailing backslashes are doubled
    /// because a closing quote follows, so c:\dir\ becomes c:\dir\\. Other backslashes stay as they
    /// are. Null gives null.
    /// </summary>
    private static string EscapeArgument(string value)
    {
        if (value == null)
            return null;

        StringBuilder escaped = new StringBuilder();
        int backslashes = 0;
        foreach (char c in value)
        {
            if (c == '\\')
            {
                backslashes++;
                continue;
            }

            escaped.Append('\\', c == '"' ? backslashes * 2 + 1 : backslashes);
            backslashes = 0;
            escaped.Append(c);
        }
        escaped.Append('\\', backslashes * 2);

        return escaped.ToString();
    }
}
