/*
 * Answers whether a word appears in a static keyword collection via its Contains check.
 */
using System;
using System.Collections.Generic;
internal sealed class ReservedWords
{
      private static readonly ICollection<string> keywords = new HashSet<string>();
      public static bool IsKeyword(string word)
      {
            return keywords.Contains(word);
      }
}
