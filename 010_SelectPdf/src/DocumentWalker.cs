/*
 * Records which resources are used by walking content streams. Walk first visits every section's
 * child nodes with that section's layout frame, then the section's links, and finally drains a
 * stack of saved states. The ErrorLog also serves as a shared registry: WalkNode fetches a visited
 * set, the state stack and a scanner from it by key. Because of that, each stream is scanned once
 * and every frame it uses is pushed for later. Draining the stack walks further streams, and those
 * can push more states. Cast failures are logged and set one shared flag entry instead of
 * throwing.
 */
using System;
using System.Collections.Generic;

internal sealed partial class DocumentWalker
{
    /// <summary>
    /// Walks the streams held by the entry stored under the given key.
    /// </summary>
    private void WalkEntry(AttributeSet owner, AttributeKey key, ErrorLog log)
    {
        // Only AttributeSet values are walked. A missing entry or any other value type returns
        // here, since `is` is false for null.
        Value value = owner.tja(key);
        if (!(value is AttributeSet))
            return;

        AttributeSet entry = (AttributeSet)value;
        // Type code 9 marks a set that is itself a node. Otherwise the set is treated as a
        // container, and only its direct members with code 9 are walked.
        if (entry.GetTypeCode() == 9)
            WalkNode((AttributeNode)entry, null, log);
        else
            foreach (Value item in entry.aagv())
            {
                if (item.GetTypeCode() == 9)
                    WalkNode((AttributeNode)item, null, log);
            }
    }

    public sealed class NodeState
    {
        /// <summary>
        /// A HashSet, so adding a Bit that is already present leaves the collection unchanged.
        /// </summary>
        private readonly ICollection<Bit> bits = new HashSet<Bit>();
        private bool isFresh = true;
    }

    internal sealed partial class NodeStore : IStatementSource
    {
        /// <summary>
        /// Holds one NodeState per FontCache key; Dictionary rejects a null key.
        /// </summary>
        private readonly IDictionary<FontCache, NodeState> states = new Dictionary<FontCache, NodeState>();
    }

    /**
    * Returns the font states kept in the log.
    */
    private IDictionary<FontCache, NodeState> GetFontStates(ErrorLog log)
    {
        try
        {
            // Unlike the failure paths in WalkNode, a cast failure here only logs and returns
            // null, without setting the shared flag entry, so callers must handle null.
            return ((NodeStore)log.wlt(StringTable.qdu(-1702916606))).hnf();
        }
        catch (InvalidCastException)
        {
            log.wlt(AccessLevel.Premium, StringTable.qdu(-1702916702), new object[] { });
            return null;
        }
    }

    /** <summary>Walks a stream once, using the given frame or one built from its own resources.</summary>
    */
    private void WalkNode(AttributeNode node, LayoutFrame frame, ErrorLog log)
    {
        ICollection<OrderedEntry> visited;
        try
        {
            visited = (ICollection<OrderedEntry>)log.wlt(StringTable.qdu(-1702916628));
        }
        catch (InvalidCastException)
        {
            log.wlt(AccessLevel.Premium, StringTable.qdu(-1702916779), new object[] { });
            log.wlt(StringTable.qdu(-1702916736), true);
            return;
        }

        // Nodes without an adqh() value are never walked. That value keys the visited set, so a
        // stream reached from several sections, links or states is scanned once and cycles end.
        if (node.adqh() == null || visited.Contains(node.adqh()))
            return;

        // The node is marked visited before the stack and scanner are fetched, so a node whose
        // walk fails below is not retried.
        visited.Add(node.adqh());

        Stack<AttributeSet> states;
        try
        {
            states = (Stack<AttributeSet>)log.wlt(StringTable.qdu(-1702916554));
        }
        catch (InvalidCastException)
        {
            log.wlt(AccessLevel.Premium, StringTable.qdu(-1702916839), new object[] { });
            log.wlt(StringTable.qdu(-1702916736), true);
            return;
        }

        LayoutFrame current;
        // A frame passed in wins, and its lqq() set is pushed so that WalkSavedStates later visits
        // the streams it names. With no frame and no afgs resources, the node is scanned with an
        // empty frame and nothing is pushed.
        if (frame != null)
        {
            current = frame;
            states.Push(current.lqq());
        }
        else
        {
            AttributeSet resources = node.aagu(AttributeKey.afgs);
            if (resources != null)
            {
                current = new LayoutFrame(resources);
                states.Push(resources);
            }
            else
            {
                current = new LayoutFrame(new AttributeSet());
            }
        }

        bse scanner;
        try
        {
            scanner = (bse)log.wlt(StringTable.qdu(-1702916567));
        }
        catch (InvalidCastException)
        {
            log.wlt(AccessLevel.Premium, StringTable.qdu(-1702916928), new object[] { });
            log.wlt(StringTable.qdu(-1702916736), true);
            return;
        }

        // tcy is called on the shared scanner before every tcx call, which scans the node's tiy()
        // data against the chosen frame.
        scanner.tcy();
        scanner.tcx(node.tiy(), current);
    }

    /**
      * Walks every section of the context, then the saved states.
      */
    private void Walk(Context context, ErrorLog log)
    {
        // Sections are read with 1-based indices up to hvq() inclusive, while children use 0-based
        // indices.
        for (int sectionIndex = 1; sectionIndex <= context.hvq(); sectionIndex++)
        {
            Section section = context.hvm(sectionIndex);
            for (int childIndex = 0; childIndex < section.GetChildCount(); childIndex++)
            {
                AttributeNode child = section.GetChildAt(childIndex);
                try
                {
                    WalkNode(child, section.GetLayoutFrame(), log);
                }
                catch (ConfigurationException) { throw; }
                catch (Exception)
                {
                    // ConfigurationException propagates. Any other failure is logged with the
                    // child's adqh(), sets the shared flag, and the walk moves on to the next
                    // child.
                    log.wlt(AccessLevel.Premium, StringTable.qdu(-1702916867), new object[] { child.adqh() });
                    log.wlt(StringTable.qdu(-1702916736), true);
                }
            }

            // Links are walked after the section's children, so a stream already reached through a
            // child is skipped here.
            WalkLinks(section, log);
        }

        try
        {
            // Saved states run only after every section, so states pushed by all sections are
            // drained together. The Basic-level message is logged only when draining ends without
            // an exception.
            WalkSavedStates(log);
            log.wlt(AccessLevel.Basic, StringTable.qdu(-1702917045), new object[] { });
        }
        catch (ConfigurationException) { throw; }
        catch (Exception)
        {
            log.wlt(AccessLevel.Premium, StringTable.qdu(-1702916999), new object[] { });
            log.wlt(StringTable.qdu(-1702916736), true);
        }
    }

    /** 
      * Walks the streams of the set whose marker entry matches.
      */
    private void WalkMatchingStreams(AttributeSet resources, ErrorLog log)
    {
        foreach (Value item in resources.aagv())
        {
            if (item.GetTypeCode() != 9)
                continue;

            AttributeNode node = (AttributeNode)item;
            // Only nodes whose afkg entry equals aeur are walked; all other members of the set are
            // ignored.
            if (!AttributeKey.aeur.Equals(node.aagx(AttributeKey.afkg)))
                continue;

            WalkNode(node, null, log);
        }
    }

    /**
      * Walks the entries of every link of the section.
      */
    private void WalkLinks(Section section, ErrorLog log)
    {
        AttributeSet scope = null;
        // Each link with a non-null fus() set has its afat, afft and aepk entries walked, in that
        // order. Links without such a set are skipped.
        foreach (ElementScope link in section.GetLinks())
        {
            scope = link.fus();
            if (scope != null)
            {
                WalkEntry(scope, AttributeKey.afat, log);
                WalkEntry(scope, AttributeKey.afft, log);
                WalkEntry(scope, AttributeKey.aepk, log);
            }
        }
    }

    /** 
    * Walks every stream of the set.
    */
    private void WalkStreams(AttributeSet streams, ErrorLog log)
    {
        foreach (Value item in streams.aagv())
        {
            if (item.GetTypeCode() != 9)
                continue;

            WalkNode((AttributeNode)item, null, log);
        }
    }

    /** 
    * Walks the saved states.
    */
    private void WalkSavedStates(ErrorLog log)
    {
        AttributeSet state;
        Stack<AttributeSet> states = null;
        try
        {
            states = (Stack<AttributeSet>)log.wlt(StringTable.qdu(-1702916554));
        }
        catch (InvalidCastException)
        {
            log.wlt(AccessLevel.Premium, StringTable.qdu(-1702916839), new object[] { });
            log.wlt(StringTable.qdu(-1702916736), true);
            return;
        }

        // Reading through the saved state stack...
        while (states.Count > 0)
        {
            // WalkNode calls below push more states onto this same stack, so the loop continues
            // until no newly visited stream adds one. The visited set keeps this from running
            // forever.
            state = states.Pop();
            AttributeSet streams = state.aagu(AttributeKey.afdx);
            if (streams != null)
            {
                WalkStreams(streams, log);
            }

            // The afow members pass through the marker filter in WalkMatchingStreams, while every
            // afdx member is walked.
            AttributeSet resources = state.aagu(AttributeKey.afow);
            if (resources != null)
            {
                WalkMatchingStreams(resources, log);
            }
        }
    }
}
