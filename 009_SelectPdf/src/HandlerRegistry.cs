/*
 * Keeps one process-wide table that maps operator names to handler instances, filled once by the
 * static constructor before first use. Callers look a handler up by name and then call its Apply
 * with an ObjectParser. Each entry is a single shared instance, so handlers are reused for every
 * lookup.
 */
using System.Collections.Generic;

internal abstract class HandlerRegistry
{
    /// <summary>
    /// Assigned only in RegisterHandlers; a null name passed to either lookup makes the Dictionary
    /// throw ArgumentNullException.
    /// </summary>
    private static Dictionary<string, HandlerRegistry> handlers;

    public abstract void Apply(ObjectParser parser);

    static HandlerRegistry()
	{
        RegisterHandlers();
    }

    public static bool ContainsHandler(string name)
	{
        Dictionary<string, HandlerRegistry> obj = handlers;
        string key = name;
        return obj.ContainsKey(key);
    }

    /// <summary>
    /// Returns null for an unknown name instead of throwing.
    /// </summary>
    public static HandlerRegistry GetHandler(string name)
	{
        if (handlers.TryGetValue(name, out var value))
		{
            return value;
        }

        return null;
    }

    private static void RegisterHandlers()
	{
        // Indexer assignment means that a later entry under an equal key silently replaces an
        // earlier one.
        handlers = new Dictionary<string, HandlerRegistry>();
        handlers[StringResolver.Decode(-75589001)] = new ObjectListLoader();
        handlers[StringResolver.Decode(-75589117)] = new ccm();
        handlers[StringResolver.Decode(-75589089)] = new TerminatorReader();
        handlers[StringResolver.Decode(-75589075)] = new ahi();
        handlers[StringResolver.Decode(-75589059)] = new ValueEmitter();
        handlers[StringResolver.Decode(-75588669)] = new ReleaseHandler();
        handlers[StringResolver.Decode(-75588655)] = new fep();
        handlers[StringResolver.Decode(-75588625)] = new dgy();
        handlers[StringResolver.Decode(-75588612)] = new StateSerializer();
        handlers[StringResolver.Decode(-75517252)] = new TransformVisitor();
        handlers[StringResolver.Decode(-75588725)] = new ClearAndRunCommand();
        handlers[StringResolver.Decode(-75588729)] = new PopStackVisitor();
        handlers[StringResolver.Decode(-75588707)] = new SwapOperation();
        handlers[StringResolver.Decode(-75588696)] = new dhf();
        handlers[StringResolver.Decode(-75588698)] = new ElementLoadHandler();
        handlers[StringResolver.Decode(-75564224)] = new LengthEmitter();
        handlers[StringResolver.Decode(-75598924)] = new VisitAcceptor();
        handlers[StringResolver.Decode(-75588938)] = new SpecialValueFilter();
        // Some handler types are registered under two names, each time as a separate instance.
        handlers[StringResolver.Decode(-75589041)] = new SpecialValueFilter();
        handlers[StringResolver.Decode(-75588676)] = new EmptyVisitor();
        handlers[StringResolver.Decode(-75574222)] = new ContentOperatorInspector();
        handlers[StringResolver.Decode(-75684627)] = new ContentOperatorInspector();
        handlers[StringResolver.Decode(-75588785)] = new DefaultVisitor();
        handlers[StringResolver.Decode(-75588795)] = new IndexedAssignment();
        handlers[StringResolver.Decode(-75575528)] = new LineBreakProcessor();
        handlers[StringResolver.Decode(-75588781)] = new LineBreakProcessor();
        handlers[StringResolver.Decode(-75588760)] = new fbr();
        handlers[StringResolver.Decode(-75588743)] = new ItemCountOperation();
        handlers[StringResolver.Decode(-75588854)] = new ValueSerializer();
        handlers[StringResolver.Decode(-75588863)] = new ExpressionWriter();
        handlers[StringResolver.Decode(-75588842)] = new der();
        handlers[StringResolver.Decode(-75588830)] = new cdg();
        handlers[StringResolver.Decode(-75588805)] = new fac();
        handlers[StringResolver.Decode(-75588255)] = new ElementStyler();
    }
}
