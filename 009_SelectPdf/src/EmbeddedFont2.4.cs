internal sealed partial class EmbeddedFont2
{

    /// <summary>
    /// Maps a keyword to its replacement through nested switches. The outer switch is on
    /// key.Length. The inner switch is on one character, at a position chosen for each length. Each
    /// inner branch then does a full string comparison against its entries. Only the branch picked
    /// by length and character is searched, so a call decodes just that branch's candidate strings
    /// plus the one result it returns. The method reads and writes no fields, so its result depends
    /// only on the argument and on what StringResolver.Decode yields for each number.
    /// </summary>
    internal static string Translate(string key)
    {
        // A null key skips every lookup and goes straight to the final return, so null comes back
        // as null instead of throwing on key.Length.
        if (key != null)
        {
            // The length picks the group of entries to search. Lengths with no case here, such as
            // 0, 1 or anything above 15, fall straight through to the final return unchanged. The
            // cases are not in numeric order, which has no effect on how a switch matches.
            switch (key.Length)
            {
                // Four-character keys are split by their first character. The character case only
                // narrows which comparisons run; the full equality test in each branch decides the
                // match. A new pair must therefore go under the case for both its length and its
                // character at the switched position, or it will never be reached.
                case 4:
                    // key[0] is always within range here because the length is already known to be
                    // 4.
                    switch (key[0])
                    {
                        case 'c':
                            // String == in .NET compares ordinally and is case-sensitive. A key
                            // that differs only in letter case, or has extra spaces, does not
                            // match and is returned as given.
                            if (key == StringResolver.Decode(-75700623)) return StringResolver.Decode(-75529004);
                            break;
                        case 'f':
                            // Two entries share this branch. The checks run top to bottom and the
                            // first equal one returns, so a key reaches the second comparison only
                            // after failing the first.
                            if (key == StringResolver.Decode(-75726060)) return StringResolver.Decode(-75684817);
                            if (key == StringResolver.Decode(-75725525)) return StringResolver.Decode(-75684816);
                            break;
                        case 'l':
                            if (key == StringResolver.Decode(-75541977)) return StringResolver.Decode(-75684075);
                            break;
                        case 'n':
                            if (key == StringResolver.Decode(-75546392)) return StringResolver.Decode(-75684476);
                            break;
                        case 'p':
                            if (key == StringResolver.Decode(-75535966)) return StringResolver.Decode(-75684067);
                            break;
                        case 'r':
                            if (key == StringResolver.Decode(-75555853)) return StringResolver.Decode(-75529513);
                            break;
                        case 'z':
                            if (key == StringResolver.Decode(-75509062)) return StringResolver.Decode(-75684773);
                            break;
                    }
                    // This break ends the length-4 group. A four-character key that matched no
                    // entry, whether or not its first character had a case, goes on to the final
                    // return of the unchanged key.
                    break;
                // Three-character keys, also split on the first character.
                case 3:
                    switch (key[0])
                    {
                        case 'b':
                            // This result is the same decoded value returned for one of the
                            // nine-character keys starting with 'b'. Several keys can map to one
                            // result, so the table cannot be inverted to recover which keyword was
                            // given.
                            if (key == StringResolver.Decode(-75697351)) return StringResolver.Decode(-75684627);
                            break;
                        case 'e':
                            if (key == StringResolver.Decode(-75724408)) return StringResolver.Decode(-75529093);
                            break;
                        case 'o':
                            if (key == StringResolver.Decode(-75532535)) return StringResolver.Decode(-75684756);
                            break;
                        case 's':
                            if (key == StringResolver.Decode(-75560873)) return StringResolver.Decode(-75684411);
                            break;
                        case 't':
                            if (key == StringResolver.Decode(-75551066)) return StringResolver.Decode(-75684751);
                            break;
                    }
                    break;
                case 5:
                    // Five-character keys are split on key[2], the third character, instead of the
                    // first; with the length fixed at 5 that index is always in range. For
                    // example, a five-character key whose third character is 'x' has no case and
                    // is returned unchanged.
                    switch (key[2])
                    {
                        // Three entries share the third character 'a'. Each is tested in turn, and
                        // a key matching none of them falls through unchanged.
                        case 'a':
                            if (key == StringResolver.Decode(-75711665)) return StringResolver.Decode(-75684043);
                            if (key == StringResolver.Decode(-75561303)) return StringResolver.Decode(-75671065);
                            // This result value is also returned for one of the six-character keys
                            // starting with 's', another case of two keys sharing one replacement.
                            if (key == StringResolver.Decode(-75561101)) return StringResolver.Decode(-75665965);
                            break;
                        case 'e':
                            if (key == StringResolver.Decode(-75699380)) return StringResolver.Decode(-75528391);
                            break;
                        case 'g':
                            if (key == StringResolver.Decode(-75723198)) return StringResolver.Decode(-75684365);
                            break;
                        case 'l':
                            if (key == StringResolver.Decode(-75701432)) return StringResolver.Decode(-75686886);
                            break;
                        case 'm':
                            if (key == StringResolver.Decode(-75702076)) return StringResolver.Decode(-75670775);
                            break;
                        case 'n':
                            if (key == StringResolver.Decode(-75544097)) return StringResolver.Decode(-75528715);
                            break;
                        // Two keys with third character 'r' are told apart only by the full
                        // comparisons that follow.
                        case 'r':
                            if (key == StringResolver.Decode(-75548666)) return StringResolver.Decode(-75684838);
                            if (key == StringResolver.Decode(-75699957)) return StringResolver.Decode(-75529009);
                            break;
                        case 'u':
                            if (key == StringResolver.Decode(-75723847)) return StringResolver.Decode(-75690221);
                            break;
                        case 'v':
                            if (key == StringResolver.Decode(-75558418)) return StringResolver.Decode(-75684370);
                            break;
                    }
                    break;
                case 6:
                    // Six-character keys are the largest group and switch on the first character,
                    // with key[0] always in range for this length.
                    switch (key[0])
                    {
                        // Upper-case 'L', 'O' and 'S' are separate cases from the lower-case
                        // letters because char matching in a switch is exact. A key starting with
                        // 'l' rather than 'L' goes to the lower-case branch and is compared
                        // against different entries.
                        case 'L':
                            if (key == StringResolver.Decode(-75748495)) return StringResolver.Decode(-75518578);
                            break;
                        case 'O':
                            if (key == StringResolver.Decode(-75749100)) return StringResolver.Decode(-75518537);
                            break;
                        case 'S':
                            if (key == StringResolver.Decode(-75702289)) return StringResolver.Decode(-75529558);
                            break;
                        // Three entries share first character 'a'. The checks stop at the first
                        // equal one.
                        case 'a':
                            if (key == StringResolver.Decode(-75705581)) return StringResolver.Decode(-75518471);
                            if (key == StringResolver.Decode(-75696844)) return StringResolver.Decode(-75528415);
                            if (key == StringResolver.Decode(-75694496)) return StringResolver.Decode(-75518545);
                            break;
                        case 'b':
                            if (key == StringResolver.Decode(-75700129)) return StringResolver.Decode(-75528394);
                            break;
                        case 'c':
                            if (key == StringResolver.Decode(-75700513)) return StringResolver.Decode(-75529571);
                            break;
                        // Four entries share first character 'd'. A key that misses here costs
                        // four decodes and four comparisons before the unchanged key is returned.
                        case 'd':
                            if (key == StringResolver.Decode(-75719382)) return StringResolver.Decode(-75528971);
                            if (key == StringResolver.Decode(-75721144)) return StringResolver.Decode(-75529061);
                            if (key == StringResolver.Decode(-75721659)) return StringResolver.Decode(-75529045);
                            if (key == StringResolver.Decode(-75721307)) return StringResolver.Decode(-75669096);
                            break;
                        // With five entries, this branch has the most comparisons of any in the
                        // table. A six-character key starting with 'e' can decode up to five
                        // candidate strings before it matches or misses.
                        case 'e':
                            if (key == StringResolver.Decode(-75721956)) return StringResolver.Decode(-75529039);
                            if (key == StringResolver.Decode(-75723043)) return StringResolver.Decode(-75529151);
                            if (key == StringResolver.Decode(-75723396)) return StringResolver.Decode(-75518479);
                            if (key == StringResolver.Decode(-75724033)) return StringResolver.Decode(-75529118);
                            if (key == StringResolver.Decode(-75725071)) return StringResolver.Decode(-75684146);
                            break;
                        case 'f':
                            if (key == StringResolver.Decode(-75725895)) return StringResolver.Decode(-75529205);
                            break;
                        case 'h':
                            if (key == StringResolver.Decode(-75715380)) return StringResolver.Decode(-75688555);
                            break;
                        case 'i':
                            if (key == StringResolver.Decode(-75715393)) return StringResolver.Decode(-75528756);
                            if (key == StringResolver.Decode(-75716748)) return StringResolver.Decode(-75528748);
                            break;
                        case 'l':
                            if (key == StringResolver.Decode(-75542165)) return StringResolver.Decode(-75528732);
                            break;
                        case 'm':
                            if (key == StringResolver.Decode(-75544374)) return StringResolver.Decode(-75529053);
                            if (key == StringResolver.Decode(-75542880)) return StringResolver.Decode(-75528707);
                            break;
                        case 'n':
                            if (key == StringResolver.Decode(-75530937)) return StringResolver.Decode(-75499306);
                            break;
                        case 'o':
                            if (key == StringResolver.Decode(-75531386)) return StringResolver.Decode(-75528813);
                            if (key == StringResolver.Decode(-75531871)) return StringResolver.Decode(-75528773);
                            if (key == StringResolver.Decode(-75531966)) return StringResolver.Decode(-75499269);
                            if (key == StringResolver.Decode(-75533355)) return StringResolver.Decode(-75528860);
                            break;
                        case 'p':
                            if (key == StringResolver.Decode(-75535007)) return StringResolver.Decode(-75678977);
                            break;
                        case 's':
                            if (key == StringResolver.Decode(-75557572)) return StringResolver.Decode(-75529492);
                            // This result is shared with one of the five-character keys whose
                            // third character is 'a'.
                            if (key == StringResolver.Decode(-75528267)) return StringResolver.Decode(-75665965);
                            break;
                        case 'u':
                            if (key == StringResolver.Decode(-75551610)) return StringResolver.Decode(-75518585);
                            break;
                        case 'z':
                            if (key == StringResolver.Decode(-75508369)) return StringResolver.Decode(-75529565);
                            break;
                    }
                    break;
                case 11:
                    // Eleven-character keys are split on the first character. Upper-case 'E' comes
                    // before the lower-case cases, but case order has no effect on matching.
                    switch (key[0])
                    {
                        case 'E':
                            if (key == StringResolver.Decode(-75744941)) return StringResolver.Decode(-75518561);
                            break;
                        case 'a':
                            if (key == StringResolver.Decode(-75696970)) return StringResolver.Decode(-75669006);
                            if (key == StringResolver.Decode(-75705930)) return StringResolver.Decode(-75518529);
                            break;
                        case 'b':
                            if (key == StringResolver.Decode(-75699611)) return StringResolver.Decode(-75684667);
                            break;
                        case 'e':
                            if (key == StringResolver.Decode(-75722722)) return StringResolver.Decode(-75518553);
                            break;
                        case 'i':
                            if (key == StringResolver.Decode(-75715568)) return StringResolver.Decode(-75528764);
                            break;
                        case 'o':
                            if (key == StringResolver.Decode(-75532135)) return StringResolver.Decode(-75528789);
                            if (key == StringResolver.Decode(-75532866)) return StringResolver.Decode(-75528892);
                            if (key == StringResolver.Decode(-75533591)) return StringResolver.Decode(-75528868);
                            break;
                        case 'p':
                            if (key == StringResolver.Decode(-75535694)) return StringResolver.Decode(-75528948);
                            break;
                        case 'q':
                            if (key == StringResolver.Decode(-75538416)) return StringResolver.Decode(-75668445);
                            break;
                    }
                    break;
                // Ten-character keys have one entry per first character, so a branch that is
                // reached needs at most one comparison.
                case 10:
                    switch (key[0])
                    {
                        case 'a':
                            if (key == StringResolver.Decode(-75697053)) return StringResolver.Decode(-75684659);
                            break;
                        case 'b':
                            if (key == StringResolver.Decode(-75699503)) return StringResolver.Decode(-75684635);
                            break;
                        case 'c':
                            if (key == StringResolver.Decode(-75701599)) return StringResolver.Decode(-75528980);
                            break;
                        case 'e':
                            if (key == StringResolver.Decode(-75725145)) return StringResolver.Decode(-75529101);
                            break;
                        case 'g':
                            if (key == StringResolver.Decode(-75711270)) return StringResolver.Decode(-75529191);
                            break;
                        case 'l':
                            if (key == StringResolver.Decode(-75542472)) return StringResolver.Decode(-75528724);
                            break;
                        case 'n':
                            if (key == StringResolver.Decode(-75531552)) return StringResolver.Decode(-75684154);
                            break;
                        case 'o':
                            if (key == StringResolver.Decode(-75532898)) return StringResolver.Decode(-75528882);
                            break;
                        case 'p':
                            if (key == StringResolver.Decode(-75534608)) return StringResolver.Decode(-75670783);
                            break;
                        case 'q':
                            if (key == StringResolver.Decode(-75538328)) return StringResolver.Decode(-75529527);
                            break;
                        case 'r':
                            if (key == StringResolver.Decode(-75554933)) return StringResolver.Decode(-75529505);
                            break;
                        case 'u':
                            if (key == StringResolver.Decode(-75551828)) return StringResolver.Decode(-75684051);
                            break;
                    }
                    break;
                case 8:
                    // Eight-character keys switch on key[1], the second character. Two keys with
                    // the same first letter can therefore land in different branches here, and a
                    // new eight-character pair must be filed by its second character.
                    switch (key[1])
                    {
                        case 'c':
                            if (key == StringResolver.Decode(-75700504)) return StringResolver.Decode(-75529020);
                            break;
                        case 'i':
                            if (key == StringResolver.Decode(-75720925)) return StringResolver.Decode(-75529069);
                            break;
                        case 'l':
                            if (key == StringResolver.Decode(-75723391)) return StringResolver.Decode(-75529127);
                            break;
                        case 'o':
                            if (key == StringResolver.Decode(-75722093)) return StringResolver.Decode(-75529032);
                            break;
                        case 'r':
                            if (key == StringResolver.Decode(-75726567)) return StringResolver.Decode(-75529216);
                            break;
                        case 's':
                            if (key == StringResolver.Decode(-75696652)) return StringResolver.Decode(-75662560);
                            break;
                        case 't':
                            if (key == StringResolver.Decode(-75562478)) return StringResolver.Decode(-75518569);
                            break;
                        // Three eight-character keys share the second character 'u' and are
                        // compared one after another.
                        case 'u':
                            if (key == StringResolver.Decode(-75544752)) return StringResolver.Decode(-75528805);
                            if (key == StringResolver.Decode(-75537435)) return StringResolver.Decode(-75684035);
                            if (key == StringResolver.Decode(-75537633)) return StringResolver.Decode(-75673161);
                            break;
                    }
                    break;
                // Two-character keys are the shortest with entries. A one-character key has no
                // length case and is returned unchanged.
                case 2:
                    switch (key[0])
                    {
                        case 'a':
                            if (key == StringResolver.Decode(-75696833)) return StringResolver.Decode(-75664277);
                            break;
                        case 'm':
                            if (key == StringResolver.Decode(-75545066)) return StringResolver.Decode(-75528830);
                            break;
                        case 'o':
                            // The key and its result come from the same number here, so a match
                            // returns text equal to the input. The caller sees the same outcome as
                            // for a key not found in the table.
                            if (key == StringResolver.Decode(-75531879)) return StringResolver.Decode(-75531879);
                            break;
                    }
                    break;
                case 9:
                    // Nine-character keys are split on the first character. Upper-case 'A' and 'U'
                    // are handled apart from the lower-case branches.
                    switch (key[0])
                    {
                        case 'A':
                            if (key == StringResolver.Decode(-75743625)) return StringResolver.Decode(-75529587);
                            break;
                        case 'U':
                            if (key == StringResolver.Decode(-75703538)) return StringResolver.Decode(-75529595);
                            break;
                        case 'a':
                            if (key == StringResolver.Decode(-75706762)) return StringResolver.Decode(-75529483);
                            if (key == StringResolver.Decode(-75695452)) return StringResolver.Decode(-75684138);
                            break;
                        case 'b':
                            if (key == StringResolver.Decode(-75697248)) return StringResolver.Decode(-75673235);
                            if (key == StringResolver.Decode(-75698876)) return StringResolver.Decode(-75684643);
                            // This third entry returns the same value as the three-character key
                            // starting with 'b', so callers get one replacement for two different
                            // keywords.
                            if (key == StringResolver.Decode(-75699971)) return StringResolver.Decode(-75684627);
                            break;
                        case 'c':
                            if (key == StringResolver.Decode(-75718834)) return StringResolver.Decode(-75528987);
                            if (key == StringResolver.Decode(-75528378)) return StringResolver.Decode(-75528963);
                            break;
                        case 'd':
                            if (key == StringResolver.Decode(-75719385)) return StringResolver.Decode(-75529086);
                            // The result here is also returned for one of the six-character keys
                            // starting with 'm'.
                            if (key == StringResolver.Decode(-75721419)) return StringResolver.Decode(-75529053);
                            break;
                        case 'e':
                            if (key == StringResolver.Decode(-75722391)) return StringResolver.Decode(-75529143);
                            break;
                        case 'i':
                            if (key == StringResolver.Decode(-75717102)) return StringResolver.Decode(-75528740);
                            break;
                        case 'o':
                            if (key == StringResolver.Decode(-75531823)) return StringResolver.Decode(-75528797);
                            break;
                        case 'p':
                            if (key == StringResolver.Decode(-75533943)) return StringResolver.Decode(-75528836);
                            if (key == StringResolver.Decode(-75533912)) return StringResolver.Decode(-75670664);
                            if (key == StringResolver.Decode(-75536035)) return StringResolver.Decode(-75528955);
                            break;
                        case 'q':
                            if (key == StringResolver.Decode(-75538260)) return StringResolver.Decode(-75528912);
                            break;
                        case 's':
                            if (key == StringResolver.Decode(-75558725)) return StringResolver.Decode(-75684091);
                            break;
                        case 'u':
                            if (key == StringResolver.Decode(-75551253)) return StringResolver.Decode(-75529475);
                            break;
                    }
                    break;
                case 12:
                    // Twelve-character keys switch on key[10], the eleventh character, which is
                    // always in range because the length is exactly 12. Switching on a late
                    // position lets keys that share a long common start still be placed in
                    // separate branches.
                    switch (key[10])
                    {
                        case 'f':
                            if (key == StringResolver.Decode(-75537603)) return StringResolver.Decode(-75528926);
                            break;
                        case 'h':
                            if (key == StringResolver.Decode(-75699246)) return StringResolver.Decode(-75684651);
                            break;
                        case 'n':
                            if (key == StringResolver.Decode(-75533569)) return StringResolver.Decode(-75528876);
                            break;
                        case 's':
                            if (key == StringResolver.Decode(-75537618)) return StringResolver.Decode(-75528939);
                            break;
                        case 'u':
                            if (key == StringResolver.Decode(-75714786)) return StringResolver.Decode(-75529161);
                            break;
                        case 'w':
                            if (key == StringResolver.Decode(-75537504)) return StringResolver.Decode(-75528931);
                            break;
                    }
                    break;
                case 7:
                    // Seven-character keys, split on the first character.
                    switch (key[0])
                    {
                        case 'b':
                            // This key's result is the same value returned for one of the
                            // six-character keys starting with 'b'. The 'h' branch below likewise
                            // shares its result with a six-character key starting with 'h'.
                            if (key == StringResolver.Decode(-75528362)) return StringResolver.Decode(-75528394);
                            break;
                        case 'c':
                            if (key == StringResolver.Decode(-75700650)) return StringResolver.Decode(-75528996);
                            break;
                        case 'g':
                            if (key == StringResolver.Decode(-75712316)) return StringResolver.Decode(-75684059);
                            break;
                        case 'h':
                            if (key == StringResolver.Decode(-75528352)) return StringResolver.Decode(-75688555);
                            break;
                        case 'o':
                            if (key == StringResolver.Decode(-75533229)) return StringResolver.Decode(-75528784);
                            break;
                        case 'p':
                            if (key == StringResolver.Decode(-75534955)) return StringResolver.Decode(-75684130);
                            break;
                        case 's':
                            if (key == StringResolver.Decode(-75557930)) return StringResolver.Decode(-75529499);
                            break;
                    }
                    break;
                case 14:
                    // Fourteen-character keys switch on key[4], the fifth character. For example,
                    // a 14-character key whose fifth character is 'l' is compared with exactly one
                    // entry. Any fifth character other than 'e', 'l', 'o' or 's' skips the group
                    // entirely.
                    switch (key[4])
                    {
                        case 'e':
                            if (key == StringResolver.Decode(-75538417)) return StringResolver.Decode(-75529530);
                            break;
                        case 'l':
                            if (key == StringResolver.Decode(-75528334)) return StringResolver.Decode(-75529199);
                            break;
                        case 'o':
                            if (key == StringResolver.Decode(-75535097)) return StringResolver.Decode(-75528844);
                            break;
                        case 's':
                            if (key == StringResolver.Decode(-75712021)) return StringResolver.Decode(-75529154);
                            break;
                    }
                    break;
                case 13:
                    // Thirteen-character keys have two entries, told apart by their first
                    // character.
                    switch (key[0])
                    {
                        case 'g':
                            if (key == StringResolver.Decode(-75712057)) return StringResolver.Decode(-75529183);
                            break;
                        case 'q':
                            if (key == StringResolver.Decode(-75538280)) return StringResolver.Decode(-75528901);
                            break;
                    }
                    break;
                case 15:
                    // Length 15 has a single entry, so there is no inner switch and the key is
                    // compared with that entry directly.
                    if (key == StringResolver.Decode(-75528441))
                    {
                        return StringResolver.Decode(-75529175);
                    }
                    // Reached when a 15-character key differs from the single entry. Like every
                    // other miss, it falls through to return the unchanged key.
                    break;
            }
        }
        // This is the shared exit for null input, unlisted lengths, characters with no case, and
        // keys that failed every comparison in their branch. The caller receives its own argument
        // back, so a miss looks the same as an entry that maps a key to itself.
        return key;
    }
}
