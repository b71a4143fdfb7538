/*
 * Reads small values (a token, a boolean, a float, a point) from text at a given position by
 * matching a regular expression there. Each reader takes the position by reference and advances it
 * by exactly one character, whether or not the match succeeds and however long the match is. On a
 * failed match, each returns a default: an empty string, false, 0 or PointF.Empty.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text.RegularExpressions;

internal sealed class TokenParser
{
  /// <summary>
  /// Splits the matched point text into its X and Y parts.
  /// </summary>
  private char[] separators = new char[1]{ ',' };

  public TokenParser()
  {
  }

  internal string ReadToken(string text, ref int position)
  {
    string empty = string.Empty;
    Match match = new Regex(StringResolver.Decode(-76000809)).Match(text, position);
    ++position;
    if (!match.Success)
      return empty;
    return match.Captures[0].Value;
  }

  internal bool ReadBool(string text, ref int position)
  {
    // Stays false when there is no match or the matched text is not a valid boolean.
    bool result = false;
    Match match = new Regex(StringResolver.Decode(-75898854)).Match(text, position);
    ++position;
    if (match.Success)
      bool.TryParse(match.Captures[0].Value, out result);
    return result;
  }

  internal float ReadFloat(string text, ref int position)
  {
    float result = 0.0f;
    Match match = new Regex(StringResolver.Decode(-76000948)).Match(text, position);
    ++position;
    if (!match.Success)
      return result;
    // TryParse uses the current culture and leaves 0 if the text does not parse.
    float.TryParse(match.Captures[0].Value, out result);
    return result;
  }

  internal PointF ReadPoint(string text, ref int position)
  {
    PointF empty = PointF.Empty;
    Match match = new Regex(StringResolver.Decode(-76001017)).Match(text, position);
    ++position;
    if (!match.Success)
      return empty;
    // The match must hold two comma-separated numbers. float.Parse throws if either part is not a
    // number.
    string[] strArray = match.Captures[0].Value.Split(this.separators);
    return new PointF(float.Parse(strArray[0]), float.Parse(strArray[1]));
  }

  internal Matrix ReadMatrix(string text, ref int position)
  {
    Regex regex = new Regex(StringResolver.Decode(-76001647));
    Match match = regex.Match(text, position);
    ++position;
    Matrix matrix = null;
    return matrix;
  }
}
