/*
 * A single-substitution rule that reports a fixed feature tag and decides whether it applies
 * solely from the kind reported by the letter's CodedValue.
 */
using Microsoft.Extensions.Logging;

/// <summary>
/// Substitution rule that applies to medial letter forms
/// </summary>
internal sealed class MedialSubstitutionRule : SubstitutionRule
{
    // Properties

    /// <summary>
    /// Gets the feature tag of the substitution subtable
    /// </summary>
    public override uint FeatureTag => KeyTable.HashKey076;

    /// <summary>
    /// Gets the substitution subtable type
    /// </summary>
    public override SubstitutionRule.SubstitutionKind SubstitutionKind => SubstitutionRule.SubstitutionKind.SingleSubstitution;

    // Methods

    /// <summary>
    /// Checks whether the substitution applies to the letter
    /// </summary>
    /// <returns>
    /// true if the letter is in medial form,
    /// otherwise false
    /// </returns>
    public override bool IsMedial(CodedValue letter)
    {
        CodedValue ch = letter;

        // True only when GetKind() reports StateKind.Medial, and false for every other kind.
        bool result = ch.GetKind() == StateKind.Medial;

        return result;
    }
}
