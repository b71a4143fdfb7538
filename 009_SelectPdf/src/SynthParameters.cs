/*
 * Holds the settings for one synthesized sound: a source, volume, cutoff, filter, envelope, attack
 * and release times, and a sample sequence. Each setting is a pair of overloaded methods, a getter
 * and a setter that stores the value as given, with no validation and no shared state. Callers
 * fill the holder in any order before reading it back.
 */
using System.Collections.Generic;

internal sealed class SynthParameters
{
    private ShapeCollection3 source;

    private double volume;

    private ak cutoff;

    private ak filter;

    private brl envelope;

    private double attack;

    private double release;

    /// <summary>
    /// Only the enumerable reference is kept, so a lazy sequence is evaluated only when a caller
    /// enumerates it, and possibly again on each enumeration.
    /// </summary>
    private IEnumerable<double> samples;

    public ShapeCollection3 Source()
    {
        return source;
    }

    public void Source(ShapeCollection3 value)
    {
        source = value;
    }

    public double Volume()
    {
        return volume;
    }

    public void Volume(double value)
    {
        volume = value;
    }

    public ak Cutoff()
    {
        return cutoff;
    }

    public void Cutoff(ak value)
    {
        cutoff = value;
    }

    public ak Filter()
    {
        return filter;
    }

    public void Filter(ak value)
    {
        filter = value;
    }

    public brl Envelope()
    {
        return envelope;
    }

    public void Envelope(brl value)
    {
        envelope = value;
    }

    public double Attack()
    {
        return attack;
    }

    public void Attack(double value)
    {
        attack = value;
    }

    public double Release()
    {
        return release;
    }

    public void Release(double value)
    {
        release = value;
    }

    public IEnumerable<double> Samples()
    {
        return samples;
    }

    public void Samples(IEnumerable<double> value)
    {
        samples = value;
    }
}
