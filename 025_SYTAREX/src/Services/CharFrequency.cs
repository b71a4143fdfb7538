/*
 * Counts how often chosen characters occur in a text, and compares texts by those counts or by
 * edit distance. The dictionary maps each character of the chosen set to its count; the factory
 * methods pick letters, letters and digits, or digits. Weight and Weight_ score how many
 * characters two tables share with equal counts.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SYTAREX.Services
{
  [Serializable]
  public class CharFrequency : Dictionary<Char, Int32>
  {
    public CharFrequency()
    {
    }

    /// <summary>
    /// Each character in chars starts at 0, so its key exists even when the text lacks it; a
    /// repeated character in chars makes Add throw. The text is lowercased and characters outside
    /// chars are ignored, so FrequencyChars("Hello!") gives h=1, e=1, l=2, o=1 and zeros elsewhere.
    /// </summary>
    public CharFrequency(String chars, String text = "")
    {
      foreach (var key in chars)
      {
        this.Add(key, 0);
      }

      foreach (var Cback in text.ToLower())
      {
        if (chars.Contains(Cback))
          this[Cback]++;
      }
    }

    public static CharFrequency FrequencyChars(string text)
    {
      return new CharFrequency("abcdefghijklmnopqrstuvwxyz", text);
    }

    public static CharFrequency FrequencyOfCharOrDigit(string text)
    {
      return new CharFrequency("abcdefghijklmnopqrstuvwxyz1234567890", text);
    }

    public static CharFrequency FrequencyOfDigits(string text)
    {
      return new CharFrequency("1234567890", text);
    }

    /// <summary>
    /// Case-insensitive edit distance: d[i, j] holds the fewest single-character inserts, deletes
    /// or substitutions that turn the first i chars of s into the first j of t. For example,
    /// "Kitten" to "sitting" gives 3.
    /// </summary>
    public static int LevenshteinDistance(string s, string t)
    {
      s = s.ToLower();
      t = t.ToLower();
      int n = s.Length;
      int m = t.Length;
      int[,] d = new int[n + 1, m + 1];
      // Step 1
      if (n == 0) { return m; }
      if (m == 0) { return n; }
      // Step 2
      for (int i = 0; i <= n; d[i, 0] = i++) { }
      for (int j = 0; j <= m; d[0, j] = j++) { }
      // Step 3
      for (int i = 1; i <= n; i++)
      {
        //Step 4
        for (int j = 1; j <= m; j++)
        {
          // Step 5
          var cost = t[j - 1] == s[i - 1] ? 0 : 1;
          // Step 6
          d[i, j] = Math.Min(
                  Math.Min(d[i - 1, j] + 1, d[i, j - 1] + 1),
                  d[i - 1, j - 1] + cost);
        }
      }
      // Step 7
      return d[n, m];
    }

    /// <summary>
    /// Lists only characters with a non-zero count, uppercased and in the dictionary's enumeration
    /// order, followed by how many were listed.
    /// </summary>
    public override string ToString()
    {
      var Result = new StringBuilder();
      var Distinct = 0;
      foreach (var Key in Keys)
      {
        if (this[Key] > 0)
        {
          Distinct++;
          Result.Append(String.Format("{0} - {1}\r\n", Key.ToString().ToUpper(), this[Key]));
        }
      }
      Result.AppendLine(String.Format("{0} distinct.", Distinct));
      return Result.ToString();
    }

    /// <summary>
    /// Averages two ratios, one from each side: among keys with a non-zero count that the other
    /// table also has, the share whose counts are equal. For "aab" against "aabbbc" under
    /// FrequencyChars, this side has a and b with only a matching (1/2), the other has a, b and c
    /// with only a matching (1/3), so the result is about 0.417.
    /// </summary>
    public float Weight(CharFrequency comparTo)
    {
      int res = 0;
      int total = 0;
      foreach (var Key in Keys)
      {
        if (this[Key] > 0 && comparTo.ContainsKey(Key))
        {
          total++;
          if (this[Key] == comparTo[Key])
            res++;
        }
      }

      float Weight1 = (float)res / (float)total;
      res = 0;
      total = 0;
      foreach (var Key in comparTo.Keys)
      {
        if (comparTo[Key] > 0 && this.ContainsKey(Key))
        {
          total++;
          if (this[Key] == comparTo[Key])
            res++;
        }
      }

      float Weight2 = (float)res / (float)total;
      return (Weight1 + Weight2) / 2f;
    }

    /// <summary>
    /// Counts every shared key, zeros included, so two tables built from the same set match on each
    /// letter that both texts lack.
    /// </summary>
    public float Weight_(CharFrequency comparTo)
    {
      int res = 0;
      int total = 0;
      foreach (var Key in Keys)
      {
        if (comparTo.ContainsKey(Key))
        {
          total++;
          if (this[Key] == comparTo[Key])
            res++;
        }
      }

      return (float)res / (float)total;
    }
  }
}
