/// <summary>A brush with a weight that is applied to a canvas when it is translucent.</summary>
internal sealed class BrushStyle {
    private ColorValue2 brush;
    /// <summary>
    /// Defaults to 1; Apply acts only when the weight is below 1.
    /// </summary>
    private float weight;

    public BrushStyle(ColorValue2 brush) {
        this.brush = brush;
        weight = 1f;
    }

    public BrushStyle(ColorValue2 brush, float weight) {
        this.brush = brush;
        this.weight = weight;
    }

    public ColorValue2 GetBrush() {
        return brush;
    }

    public float GetWeight() {
        return weight;
    }

    public void ApplyOutline(Canvas canvas) {
        Apply(canvas, false);
    }

    public void ApplyInline(Canvas canvas) {
        Apply(canvas, true);
    }

    /// <summary>
    /// Inline passes the weight through WithFloatFive and outline through WithFloatSix, then hands
    /// the settings to canvas.iik; at a weight of 1 or above nothing is built and the canvas is
    /// left untouched.
    /// </summary>
    private void Apply(Canvas canvas, bool inline) {
        if (IsTranslucent()) {
            SettingsBuilder settings = new SettingsBuilder();
            if (inline) {
                settings.WithFloatFive(weight);
            }
            else {
                settings.WithFloatSix(weight);
            }

            canvas.iik(settings);
        }
    }

    private bool IsTranslucent() {
        return weight < 1f;
    }
}
