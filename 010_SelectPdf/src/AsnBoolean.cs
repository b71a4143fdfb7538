/*
 * Maps the integers 0 and 1 to two shared instances, so callers can compare by reference against
 * Disabled or Enabled; any other value throws an ArgumentException that includes the value.
 */
using System;
using System.Configuration.Provider;
using System.Text;

internal sealed partial class AsnBoolean
    : Counter
{
    public static readonly AsnBoolean Disabled = new AsnBoolean(0);

    public static readonly AsnBoolean Enabled = new AsnBoolean(1);


    public static AsnBoolean FromInt(
        int parameterVersion)
    {
        switch (parameterVersion)
        {
            case 0:
                return Disabled;
            case 1:
                return Enabled;
            default:
                throw new ArgumentException(StringTable.GetString(-1703260954) + parameterVersion,
                    StringTable.GetString(-1703261048));
        }
    }
}
