/*
 * Models a 2D affine transform in row-vector form: a point (x, y) maps to (x·M11 + y·M21 +
 * OffsetX, x·M12 + y·M22 + OffsetY). Alongside the six coefficients it caches a MatrixTypes
 * classification, computed by UpdateState in the constructor or set directly by SetAll, which lets
 * Determinant and Translate take shortcuts. Composition through operator * applies the left matrix
 * first; Rotate and PrependMatrix put the new step before the existing transform, AppendMatrix
 * after it. Mutating methods change the struct in place and also return a copy of the result.
 */
using System;
using System.Drawing;

/// <summary>Represents an affine transformation matrix.</summary>
internal struct AffineMatrix2
{
    // Fields
    private double m11;
    private double m12;
    private double m21;
    private double m22;
    private double offsetX;
    private double offsetY;
    private MatrixTypes state;

    public AffineMatrix2(double m11, double m12, double m21, double m22, double dx, double dy) {
      // Assigning a fresh default value first meets the struct rule that all fields be assigned
      // before instance methods are called.
      this = new AffineMatrix2();
      M11(m11);
      M12(m12);
      M21(m21);
      M22(m22);
      OffsetX(dx);
      OffsetY(dy);
      // UpdateState overwrites this at once, so the classification always comes from the
      // coefficients.
      state = MatrixTypes.Unknown;
      UpdateState();
    }


    /// <summary>Gets a matrix that represents an identity matrix.</summary>
    public static AffineMatrix2 Identity() {
        return new AffineMatrix2(1, 0, 0, 1, 0, 0);
    }

    public double Determinant() { 
      // Uses the cached classification: with no off-diagonal terms the product M11·M22 is enough,
      // e.g. (2, 0, 0, 3, 5, 5), classed as Scaling|Translation, gives 6.
      switch (state) {
        case MatrixTypes.Identity:
        case MatrixTypes.Translation:
          return 1;
        case MatrixTypes.Scaling:
        case MatrixTypes.Scaling | MatrixTypes.Translation:
          return M11()*M22();
        default:
          return M11()*M22() - M12()*M21();
      }
    }

    public double M11() { return m11; }
    public void M11(double value) { m11 = value; }
    public double M12() { return m12; }
    public void M12(double value) { m12 = value; }
    public double M21() { return m21; }
    public void M21(double value) { m21 = value; }
    public double M22() { return m22; }
    public void M22(double value) { m22 = value; }
    public double OffsetX() { return offsetX; }
    public void OffsetX(double value) { offsetX = value; }
    public double OffsetY() { return offsetY; }
    public void OffsetY(double value) { offsetY = value; }

    /// <summary>Multiplies two transformation matrices.</summary>
    public static AffineMatrix2 operator * (AffineMatrix2 matrixA, AffineMatrix2 matrixB) { 
      // A point transformed by A*B goes through A and then B, which is why B's offsets are added
      // unchanged while A's offsets pass through B's linear part.
      return new AffineMatrix2(
        matrixA.M11() * matrixB.M11() + matrixA.M12() * matrixB.M21(),
        matrixA.M11() * matrixB.M12() + matrixA.M12() * matrixB.M22(),
        matrixA.M21() * matrixB.M11() + matrixA.M22() * matrixB.M21(),
        matrixA.M21() * matrixB.M12() + matrixA.M22() * matrixB.M22(),
        matrixA.OffsetX() * matrixB.M11() + matrixA.OffsetY() * matrixB.M21() + matrixB.OffsetX(), 
        matrixA.OffsetX() * matrixB.M12() + matrixA.OffsetY() * matrixB.M22() + matrixB.OffsetY());
    }

    /// <summary>Indicates whether two matrices are equal.</summary>
    public static bool operator == (AffineMatrix2 matrixA, AffineMatrix2 matrixB) { 
      // Compares the six coefficients exactly and ignores the cached state, unlike Equals, which
      // also requires equal state.
      return (matrixA.M11() == matrixB.M11()) &&
        (matrixA.M21() == matrixB.M21()) &&
        (matrixA.M12() == matrixB.M12()) &&
        (matrixA.M22() == matrixB.M22()) &&
        (matrixA.OffsetX() == matrixB.OffsetX()) && 
        (matrixA.OffsetY() == matrixB.OffsetY()); 
    }

    /// <summary>Indicates whether two matrices are not equal.</summary>
    public static bool operator != (AffineMatrix2 matrixA, AffineMatrix2 matrixB) {
        return !(matrixA == matrixB);
    }

    /// <summary>
    /// Compares values, so a matrix with identity coefficients counts as identity whatever its
    /// cached state.
    /// </summary>
    public bool IsIdentity() { return (this == Identity()); }

    public AffineMatrix2 Translate(double dx, double dy) {
      // From Identity the result is a pure translation, so coefficients and state are set
      // together; in the Unknown state only the offsets change, and otherwise the Translation flag
      // is added to the existing flags.
      if (state == MatrixTypes.Identity)
        this.SetAll(1.0, 0.0, 0.0, 1.0, dx, dy, MatrixTypes.Translation);

      else if (state == MatrixTypes.Unknown) {
        OffsetX(OffsetX() + dx);
        OffsetY(OffsetY() + dy);
          
      } else {
        OffsetX(OffsetX() + dx);
        OffsetY(OffsetY() + dy);

        state |= MatrixTypes.Translation;
      }

      return this;
    }

    public AffineMatrix2 PrependMatrix(double scaleX, double scaleY, double dx, double dy) {
      // The scale-and-offset matrix goes on the left, so it acts on points before the current
      // transform.
      this = new AffineMatrix2(scaleX, 0, 0, scaleY, dx, dy) * this;

      return this;
    }

    public AffineMatrix2 AppendMatrix(double scaleX, double scaleY, double dx, double dy) {
      // Here the new matrix acts on points after the current transform.
      this = this * new AffineMatrix2(scaleX, 0, 0, scaleY, dx, dy);

      return this;
    }

    public AffineMatrix2 Rotate(double angle, double cx, double cy) {
      AffineMatrix2 t = default(AffineMatrix2);
      double w, cos, sin;

      // The angle arrives in degrees and is converted to radians.
      angle = Math.PI * angle / 180.0;

      sin = Math.Sin(angle);
      cos = Math.Cos(angle);
      // w and the reused cy are the offsets that keep (cx, cy) fixed: for 90° about (1, 0), sin =
      // 1 and cos ≈ 0 give offsets (1, -1), and the matrix (0, 1, -1, 0, 1, -1) maps (1, 0) back
      // to (1, 0).
      w = cx*(1 - cos) + cy*sin;
      cy = cy*(1 - cos) - cx*sin;

      t.SetAll(cos, sin, -sin, cos, w, cy, MatrixTypes.Unknown);

      this = t * this;

      return this;
    }

    public bool EqualsMatrix(AffineMatrix2 other) {
      return (M11() == other.M11()) &&
        (M21() == other.M21()) &&
        (M12() == other.M12()) &&
        (M22() == other.M22()) &&
        (OffsetX() == other.OffsetX()) && 
        (OffsetY() == other.OffsetY()) &&
        (state.Equals(other.state));
    }

    public double GetMaxScale(double result) {
      // dia1 and dia2 are the lengths of the images of the diagonal vectors (1, 1) and (1, -1), so
      // the identity gives √2 ≈ 1.414 for both, and result is multiplied by the larger length.
      double dia1 = Math.Sqrt(Math.Pow(M11() + M21(), 2) + Math.Pow(M12() + M22(), 2));
      double dia2 = Math.Sqrt(Math.Pow(M11() - M21(), 2) + Math.Pow(M12() - M22(), 2));

      return result*Math.Max(dia1, dia2);
    }

    public PointD Transform(PointD point) {
      double b, a = point.X;
      double c, d = point.Y;

      b = a*M11() + d*M21() + OffsetX();
      c = a*M12() + d*M22() + OffsetY();

      return new PointD(b, c);
    }

    /// <summary>Returns the hash code for this instance.</summary>
    public override int GetHashCode() {
      double a;
      // The cached state takes part in the hash, matching Equals, which also compares state.
      int hash = 391 + (a = M11()).GetHashCode();
      hash = hash*23 + (a = M12()).GetHashCode();
      hash = hash*23 + (a = M21()).GetHashCode();
      hash = hash*23 + (a = M22()).GetHashCode();
      hash = hash*23 + (a = OffsetX()).GetHashCode();
      hash = hash*23 + (a = OffsetY()).GetHashCode();
      hash = hash*23 + state.GetHashCode();

      return hash;
    }

    /// <summary>Returns a value indicating whether this instance is equal to a specified object.</summary>
    public override bool Equals(object obj) {
      // Null and objects of other types return false before the unboxing cast.
      if (obj == null)
        return false;

      if (!(obj is AffineMatrix2))
        return false;

      return EqualsMatrix((AffineMatrix2)obj);
    }
    /// <summary>Returns the numeric text representation of the current matrix.</summary>
    public override string ToString() {
      // The format string is decoded at run time and receives the coefficients in the order M11,
      // M12, M21, M22, OffsetX, OffsetY.
      return string.Format(StringResolver.Decode(-75588962), M11(), M12(), M21(), 
        M22(), OffsetX(), OffsetY());
    }

    private void UpdateState() {
      state = MatrixTypes.Identity;

      // Any non-zero off-diagonal term marks the matrix Unknown and skips the scaling and
      // translation checks.
      if ((M21() != 0.0) || (M12() != 0.0)) {
        state = MatrixTypes.Unknown;
        return;
      }

      if ((M11() != 1.0) || (M22() != 1.0))
        state = MatrixTypes.Scaling;

      if ((OffsetX() != 0.0) || (OffsetY() != 0.0))
        state |= MatrixTypes.Translation;

      // Resets to Identity when neither the Scaling nor the Translation bit is set; e.g. (2, 0, 0,
      // 2, 5, 0) keeps both bits.
      if ((state & (MatrixTypes.Scaling | MatrixTypes.Translation)) == 0)
        state = MatrixTypes.Identity;        
    }

    /// <summary>
    /// Does not call UpdateState, so callers pass a state that matches the values, as Translate
    /// does for a pure translation and Rotate does with Unknown.
    /// </summary>
    private void SetAll(double m11, double m12, double m21, double m22, double dx, double dy, MatrixTypes newState) {
      M11(m11);
      M12(m12);
      M21(m21);
      M22(m22);
      OffsetX(dx);
      OffsetY(dy);
      state = newState;
    }
}
