/*
 * Holds a double array whose length must equal the count reported by a SizedDataSource. The
 * constructor keeps the session cast to that type, which is null when the session is not one.
 */
using System;

internal sealed class DoubleArrayParameter : OptionsBase
{
    private double[] values;

    private SizedDataSource source;

    public DoubleArrayParameter(DevToolsSessionBase session)
        : base(session)
    {
        source = session as SizedDataSource;
    }

    public double[] Values()
    {
        return values;
    }

    public void SetValues(double[] value)
    {
        if (value == null)
        {
            throw new ArgumentNullException(StringResolver.Decode(-75501399), StringResolver.Decode(-75501389));
        }
        // The length is checked against the object from iwl() cast to SizedDataSource, not against
        // the field set in the constructor.
        SizedDataSource dataSource = iwl() as SizedDataSource;
        if (value.Length != dataSource.amof())
        {
            throw new ArgumentOutOfRangeException(StringResolver.Decode(-75501399), StringResolver.Decode(-75501457));
        }
        values = value;
    }

    internal SizedDataSource GetSource()
    {
        return source;
    }
}
