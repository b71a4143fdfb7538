/*
 * Removes the first seven characters from every filter name that RegexMatcher accepts. This covers
 * the aeln entry of the given dictionary, the aeum entry of its aeuf dictionary, and, recursively,
 * the same entries inside every dictionary in its aepz list. The top dictionary is changed in
 * place, while the list and every nested dictionary are replaced by changed copies.
 */
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Runtime.CompilerServices;
using System.Security.Permissions;
using System.Security;
using System.Linq;

/// <summary>
/// Strips a prefix from matching filter names of a dictionary
/// and of its nested dictionaries.
/// </summary>
internal sealed class AttributeNormalizer
    : IRenderer2
{
    public void Render(
        AttributeSet clone)
    {
        /**
         * Nested dictionaries are duplicated before they
         * are changed.
         */
        int i; // iterator
        NodeList a;
        AttributeKey obj = clone.aagx(AttributeKey.aeln);
        if (obj != null)
        {
            // Substring(7) keeps everything from the eighth character on; a name that RegexMatcher
            // does not accept is left untouched.
            if (RegexMatcher.IsMatch(obj.afpk()))
            {
                clone.aagt(AttributeKey.aeln, 
                    new AttributeKey(obj.afpk().
                        Substring(7)));
            }
        }
        AttributeSet cf = clone.aagu(AttributeKey.aeuf);
        if (cf != null)
        {
            AttributeKey cfm = cf.aagx(AttributeKey.aeum);
            if (cfm != null)
            {
                if (RegexMatcher.IsMatch(cfm.afpk()))
                {
                    // Copying first leaves the original aeuf dictionary unchanged for anyone else
                    // who holds it.
                    AttributeSet cfCopy = 
                        new AttributeSet(cf);
                    cfCopy.aagt(AttributeKey.aeum, 
                    new AttributeKey(cfm.afpk().
                        Substring(7)));
                    clone.aagt(AttributeKey.aeuf, cfCopy);
                }
            }
        }
        if ((a = clone.aags(AttributeKey.aepz)) != null)
        {
            NodeList clines =
                new NodeList(a);
            for (i = 0; i < a.wlb(); i++)
            {
                // Entries for which wlc(i) gives null stay as they were copied into clines. Each
                // other entry is copied, rendered recursively, and then placed in the new list at
                // the same index.
                AttributeSet clause = a.wlc(i);
                if (clause != null)
                {
                    AttributeSet clauseCopy = 
                        new AttributeSet(clause);
                    this.Render(clauseCopy);
                    clines.wld(i, clauseCopy);
                }
            }
            clone.aagt(AttributeKey.aepz, clines);
        }
    }
}
