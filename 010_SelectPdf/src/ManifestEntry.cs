/*
 * Captures one matched entry from a statistics object: its name, location, revision, flags, score
 * and enabled state, plus lower-cased values taken from column 3 of two row lists. Rows are string
 * arrays whose first three columns are compared against a fixed table of triples. The first
 * matching row of the secondary list gives the match key, and only when such a key exists are the
 * primary list's matching values collected. Everything is computed once in the constructor and
 * exposed read-only.
 */
using System.Collections.Generic;

internal sealed class ManifestEntry
{
    private readonly string originalName;
    private readonly string primaryValue;
    private readonly string lowerName;
    private readonly string secondaryValue;
    private readonly string location;
    private readonly int flags;
    private readonly int revision;
    private readonly float score;
    private readonly bool enabled;
    private readonly ICollection<string> valueSet;
    private readonly ICollection<string> matchedValues;
    private readonly string matchKey;

    /// <summary>
    /// Four triples read three at a time; their order sets priority in FindMatchKey, since earlier
    /// triples are tried before later ones across all rows.
    /// </summary>
    private static readonly string[] matchTriples = new string[12]
    {
        StringTable.qdu(-1703263615),
        StringTable.qdu(-1703263431),
        StringTable.qdu(-1703006722),
        StringTable.qdu(-1703263615),
        StringTable.qdu(-1703250206),
        StringTable.qdu(-1703006722),
        StringTable.qdu(-1703263431),
        StringTable.qdu(-1703250206),
        StringTable.qdu(-1703250206),
        StringTable.qdu(-1703250206),
        StringTable.qdu(-1703263615),
        StringTable.qdu(-1703250206)
    };

    internal ManifestEntry(ConnectionStatistics statistics, float score, bool enabled)
    {
        originalName = statistics.ywk();
        lowerName = originalName.ToLowerInvariant();
        // Needs the primary list to have at least one row with a non-null fourth column, otherwise
        // this throws; the secondary list may be null.
        primaryValue = statistics.ywj()[0][3].ToLowerInvariant();
        secondaryValue = ((statistics.ywm() != null && statistics.ywm()[0][3] != null) ? statistics.ywm()[0][3].ToLowerInvariant() : null);
        location = statistics.ywn();
        revision = statistics.ywp();
        flags = statistics.ywz();
        this.score = score;
        this.enabled = enabled;
        // matchKey must be set before CollectMatchedValues runs, because that method reads the
        // field to decide whether to collect anything.
        matchKey = FindMatchKey(statistics);
        valueSet = CollectValues(statistics);
        matchedValues = CollectMatchedValues(statistics);
    }

    public string GetOriginalName()
    {
        return originalName;
    }

    public string GetLocation()
    {
        return location;
    }

    public int GetRevision()
    {
        return revision;
    }

    public float GetScore()
    {
        return score;
    }

    public bool IsEnabled()
    {
        return enabled;
    }

    public bool HasFirstFlag()
    {
        // Bit 0 of flags; for flags 3 both this and HasSecondFlag return true.
        bool result = (flags & 1) != 0;
        return result;
    }

    public bool HasSecondFlag()
    {
        bool result = (flags & 2) != 0;
        return result;
    }

    public string GetPrimaryValue()
    {
        return primaryValue;
    }

    public string GetLowerName()
    {
        return lowerName;
    }

    public string GetSecondaryValue()
    {
        return secondaryValue;
    }

    public ICollection<string> GetValueSet()
    {
        return valueSet;
    }

    public ICollection<string> GetMatchedValues()
    {
        return matchedValues;
    }

    internal string GetMatchKey()
    {
        return matchKey;
    }

    private ICollection<string> CollectValues(ConnectionStatistics statistics)
    {
        ICollection<string> values = new HashSet<string>();
        foreach (string[] row in statistics.ywj())
        {
            values.Add(row[3].ToLowerInvariant());
        }
        return values;
    }

    private string FindMatchKey(ConnectionStatistics statistics)
    {
        if (statistics.ywm() != null)
        {
            // The outer loop walks triples and the inner loop rows, so a row matching the first
            // triple wins over an earlier row that matches only a later triple.
            for (int index = 0; index < matchTriples.Length; index += 3)
            {
                foreach (string[] row in statistics.ywm())
                {
                    if (matchTriples[index].Equals(row[0]) && matchTriples[index + 1].Equals(row[1]) && matchTriples[index + 2].Equals(row[2]))
                    {
                        return row[3].ToLowerInvariant();
                    }
                }
            }
        }
        return null;
    }

    private ICollection<string> CollectMatchedValues(ConnectionStatistics statistics)
    {
        if (matchKey != null)
        {
            ICollection<string> values = new HashSet<string>();
            foreach (string[] row in statistics.ywj())
            {
                for (int index = 0; index < matchTriples.Length; index += 3)
                {
                    if (matchTriples[index].Equals(row[0]) && matchTriples[index + 1].Equals(row[1]) && matchTriples[index + 2].Equals(row[2]))
                    {
                        // Unlike the other values these keep their original case; the break stops
                        // testing further triples once one matches, and duplicates collapse in the
                        // set.
                        values.Add(row[3]);
                        break;
                    }
                }
            }
            return values;
        }
        // With no match key an empty set is returned, never null.
        return new HashSet<string>();
    }
}
