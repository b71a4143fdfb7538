/// <summary>
/// Both helpers call UnitConverter2 with MeasureUnit.Point as the unit.
/// </summary>
internal sealed class UnitConverter
{
  public static float ToPoints(float value) => UnitConverter2.ConvertFromPoints(value, MeasureUnit.Point);

  public static float FromPoints(float value) => UnitConverter2.ConvertToPoints(value, MeasureUnit.Point);
}
