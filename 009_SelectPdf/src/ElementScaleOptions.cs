/*
 * Holds one double scale value for an element, starting at 1.0, exposed through a getter and
 * setter; the session is passed on to the base options constructor.
 */
using System.Runtime.CompilerServices;

/// <summary>
/// Options holding an element scale value.
/// </summary>
internal sealed class ElementScaleOptions : OptionsBase
{
    private double elementScale = 1.0;

    /// <summary>
    /// The ElementScaleOptions class cannot be inherited.
    /// </summary>
    public ElementScaleOptions(DevToolsSessionBase session)
        : base(session)
    {
    }

    /// <summary>
    /// Gets the element scale.
    /// </summary>
    /// <returns>Returns the element scale.</returns>
    public double GetElementScale()
    {
        return elementScale;
    }

    /// <summary>
    /// Sets the element scale.
    /// </summary>
    /// <param name="value">Input element scale.</param>
    public void SetElementScale(double value)
    {
        // Stores the value as given, with no range check.
        elementScale = value;
    }
}
