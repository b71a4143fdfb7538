/*
 * Gathers the identifier strings of the supported cipher algorithms from several algorithm
 * catalogues into named static fields and into KeyList, a single list with a fixed order.
 */
using System.Collections;

abstract class KnownKeyNames
{
    public static readonly string PrimaryKey;

    public static readonly string SecondaryKey;

    public static readonly string TertiaryKey;

    public static readonly string QuaternaryKey;

    public static readonly string QuinaryKey;

    public static readonly string SenaryKey;

    public static readonly string SeptenaryKey;

    public static readonly string OctonaryKey;

    public static readonly string NonaryKey;

    public static readonly string AcyKey;

    public static readonly string AbedKey;

    public static readonly string AbeeKey;

    public static readonly string AbobKey;

    public static readonly IList KeyList;

    /// <summary>
    /// The static constructor runs once, before first use of any member, so every field is filled
    /// before KeyList is built from them.
    /// </summary>
    static KnownKeyNames()
    {
        KnownKeyNames.PrimaryKey = AlgorithmIds.StandardCipher.GetIdentifier();
        KnownKeyNames.SecondaryKey = CipherAlgorithms.CbcCipher.GetIdentifier();
        KnownKeyNames.TertiaryKey = NistAlgorithms.FirstCipher.GetIdentifier();
        KnownKeyNames.QuaternaryKey = NistAlgorithms.SecondCipher.GetIdentifier();
        KnownKeyNames.QuinaryKey = NistAlgorithms.ThirdCipher.GetIdentifier();
        KnownKeyNames.SenaryKey = NistAlgorithms.FourthCipher.GetIdentifier();
        KnownKeyNames.SeptenaryKey = BlockAlgorithms.FirstCipher.GetIdentifier();
        KnownKeyNames.OctonaryKey = BlockAlgorithms.SecondCipher.GetIdentifier();
        KnownKeyNames.NonaryKey = BlockAlgorithms.ThirdCipher.GetIdentifier();
        KnownKeyNames.AcyKey = LegacyAlgorithms.Cipher.GetIdentifier();
        KnownKeyNames.AbedKey = ExtendedAlgorithms.FirstCipher.GetIdentifier();
        KnownKeyNames.AbeeKey = ExtendedAlgorithms.SecondCipher.GetIdentifier();
        KnownKeyNames.AbobKey = WrapAlgorithms.Cipher.GetIdentifier();

        // The list order differs from the field order: the LegacyAlgorithms and ExtendedAlgorithms
        // identifiers come first, then StandardCipher, the three BlockAlgorithms ones, CbcCipher,
        // the four NistAlgorithms ones, and the WrapAlgorithms one last; code that walks KeyList
        // in order sees them in this sequence.
        string[] array = new string[]
        {
            KnownKeyNames.AcyKey,
            KnownKeyNames.AbedKey,
            KnownKeyNames.AbeeKey,

            KnownKeyNames.PrimaryKey,

            KnownKeyNames.SeptenaryKey,
            KnownKeyNames.OctonaryKey,
            KnownKeyNames.NonaryKey,

            KnownKeyNames.SecondaryKey,

            KnownKeyNames.TertiaryKey,
            KnownKeyNames.QuaternaryKey,
            KnownKeyNames.QuinaryKey,
            KnownKeyNames.SenaryKey,

            KnownKeyNames.AbobKey
        };
        string[] array2 = array;
        KnownKeyNames.KeyList = ListFactory.CreateList();
        string[] array3 = array2;
        // Entries are added one at a time in array order, and the loop itself does no filtering,
        // so KeyList receives all thirteen identifiers in the order above.
        for (int i = 0; i < array3.Length; i++)
        {
            string value = array3[i];
            KnownKeyNames.KeyList.Add(value);
        }
    }
}
