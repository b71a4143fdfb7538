using System.Collections.Generic;

/// <summary>
/// Wraps a list of measurements, which stays null until one is assigned.
/// </summary>
internal sealed class MetricsSnapshot
{
    private List<Measurement> metrics;

    public List<Measurement> Metrics
    {
        get => this.metrics;
        set => this.metrics = value;
    }
}
