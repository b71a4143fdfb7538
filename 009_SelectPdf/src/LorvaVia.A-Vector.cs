/// <summary>
/// Matrix2 holds six floats, and ToString joins them in field order with a fixed separator,
/// formatting each with the current culture.
/// </summary>
internal struct Matrix2
{
    #region Fields (6)

    public float M11;
    public float M12;
    public float M21;
    public float M22;
    public float Dx;
    public float Dy;

    #endregion Fields

    #region Methods (1)

    // Public Methods (1) 

    public override string ToString ()
    {
        return (this.M11.ToString () + StringResolver.Decode (-75665965) +
                this.M12.ToString () + StringResolver.Decode (-75665965) +
                this.M21.ToString () + StringResolver.Decode (-75665965) +
                this.M22.ToString () + StringResolver.Decode (-75665965) +
                this.Dx.ToString () + StringResolver.Decode (-75665965) +
                this.Dy.ToString ());
    }
    #endregion Methods 
}
