/*
 * Prints a one-line warning to standard output that names the label and the provider's
 * description.
 */
using System;
using System.IO;

internal sealed class ConsoleReportNode : DispatcherBase
{
    protected internal string Label;

    public ConsoleReportNode(string label)
    {
        this.Label = label;
    }

    protected internal override void PrintLabelledValue(ITitleProvider provider, ReportContext context)
    {
        TextWriter writer = Console.Out;
        string format = "Warning while processing {1}: Unexpected end of content stream on the {0}";
        object[] args = new object[2];
        // The label fills {0} and the description fills {1}, so the description appears first in
        // the text.
        args[0] = this.Label;
        args[1] = provider.Describe();
        writer.WriteLine(MessageFormatter.abzr(format, args));
    }
}
