/*
 * Groups small internal helpers used while producing PDF output. A pointer event payload is bound
 * to a page, and a timeout holder has a fallback value. A table of identifiers builds later keys
 * from earlier ones, and a state object writes two fixed strings to a writer. A static
 * name-to-handler table is filled once on first use, and a font class derives all metrics from its
 * size. Page settings are read from XML attributes, and a content operator consumes operands from
 * the parser's stack in a fixed order.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;
using System.Threading;
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Logging.Abstractions;
using System.Web;
using System.Net.Http;
using System.Diagnostics;
using Microsoft.IO;
using System.Text.Json;
using System.Dynamic;
using System.Drawing.Imaging;
using System.Security;
using System.Security.Cryptography;
using System.Xml;

using System.Net.NetworkInformation;
using System.Drawing.Text;
using Newtonsoft.Json.Serialization;
using System.Drawing.Drawing2D;
using System.Net.Http.Headers;

/// <summary>
/// Property pairs are exposed as overloaded getter and setter methods rather than C# properties.
/// </summary>
internal sealed class PointerEventArgs : EventArgs
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private bool isPressed;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PointF position;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private PdfPage2 target;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int offsetX;
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private int offsetY;
    /// <summary>
    /// A null page is rejected here, but the Target setter does not check again. The press flag is
    /// not a parameter, so every new instance starts unpressed until IsPressed(true) is called.
    /// </summary>
    public PointerEventArgs(PointF position, PdfPage2 target, int offsetX, int offsetY) {
        if (target == null) {
            throw new Exception(StringResolver.Decode(-75901179));
        }
        this.position = position;
        this.target = target;
        this.offsetX = offsetX;
        this.offsetY = offsetY;
    }
    public bool IsPressed() => isPressed;
    /// <summary>
    /// The setters assign only when the value differs, so setting the same value leaves the field
    /// untouched.
    /// </summary>
    public void IsPressed(bool value) {
        if (isPressed != value) {
            isPressed = value;
        }
    }
    public PdfPage2 Target() => target;
    public void Target(PdfPage2 value) {
        if (target != value) {
            target = value;
        }
    }
    public PointF Position() => position;
    public void Position(PointF value) {
        if (position != value) {
            position = value;
        }
    }
    public int OffsetX() => offsetX;
    public void OffsetX(int value) {
        if (offsetX != value) {
            offsetX = value;
        }
    }
    public int OffsetY() => offsetY;
    public void OffsetY(int value) {
        if (offsetY != value) {
            offsetY = value;
        }
    }
}
internal sealed class NavigationSettings
{
    /// <summary>
    /// Stays null until NavigationTimeout is assigned, and while null the navigation timeout
    /// follows Timeout.
    /// </summary>
    private int? _defaultNavigationTimeout;
    private int timeout = 30000;
    public int NavigationTimeout {
        // With no override, NavigationTimeout returns 30000, and after Timeout = 5000 it returns
        // 5000. Once NavigationTimeout = 10000 is set, it stays 10000 whatever Timeout becomes.
        // The setter takes a plain int, so the override cannot be cleared back to null.
        get => _defaultNavigationTimeout ?? Timeout;
        set => _defaultNavigationTimeout = value;
    }
    public int Timeout {
        get => timeout;
        set => timeout = value;
    }
}
/// <summary>
/// Static initializers run in textual order, so each composed key must be declared below the key it
/// reads.
/// </summary>
internal abstract class ResourceKeys2
{
    internal static readonly ObjectIdentifier PrimaryKey = new ObjectIdentifier(StringResolver.Decode(-75938040));
    internal static readonly ObjectIdentifier SecondaryKey = new ObjectIdentifier(StringResolver.Decode(-75928718));
    internal static readonly ObjectIdentifier TertiaryKey = new ObjectIdentifier(StringResolver.Decode(-75929403));
    internal static readonly ObjectIdentifier QuaternaryKey = new ObjectIdentifier(StringResolver.Decode(-75929385));
    internal static readonly ObjectIdentifier QuinaryKey = new ObjectIdentifier(StringResolver.Decode(-75928820));
    internal static readonly ObjectIdentifier SenaryKey = new ObjectIdentifier(StringResolver.Decode(-75928801));
    internal static readonly ObjectIdentifier SeptenaryKey = new ObjectIdentifier(StringResolver.Decode(-75930175));
    internal static readonly ObjectIdentifier OctonaryKey = new ObjectIdentifier(StringResolver.Decode(-75930160));
    internal static readonly ObjectIdentifier NonaryKey = new ObjectIdentifier(StringResolver.Decode(-75933330));
    internal static readonly ObjectIdentifier DecimalKey = new ObjectIdentifier(StringResolver.Decode(-75933954));
    internal static readonly ObjectIdentifier UndecimalKey = new ObjectIdentifier(StringResolver.Decode(-75932898));
    internal static readonly ObjectIdentifier DuodecimalKey = new ObjectIdentifier(StringResolver.Decode(-75930141));
    internal static readonly ObjectIdentifier BaseKey = new ObjectIdentifier(StringResolver.Decode(-75930125));
    /// <summary>
    /// If BaseKey were moved below this line, it would still be null here. The ?. would then give
    /// null, which string.Concat treats as empty, leaving only the suffix. BaseKeyPrimary and
    /// DerivedKeyAlternate share the same suffix but have different prefixes.
    /// </summary>
    internal static readonly ObjectIdentifier BaseKeyPrimary = new ObjectIdentifier(string.Concat(BaseKey?.ToString(), StringResolver.Decode(-75930233)));
    internal static readonly ObjectIdentifier DerivedKey = new ObjectIdentifier(string.Concat(BaseKey?.ToString(), StringResolver.Decode(-75930212)));
    internal static readonly ObjectIdentifier DerivedKeyExtended = new ObjectIdentifier(string.Concat(DerivedKey?.ToString(), StringResolver.Decode(-75933716)));
    internal static readonly ObjectIdentifier DerivedKeyAlternate = new ObjectIdentifier(string.Concat(DerivedKey?.ToString(), StringResolver.Decode(-75930233)));
    /// <summary>
    /// These aliases point to the same instances as the keys they copy, so reference comparisons
    /// between alias and original hold.
    /// </summary>
    internal static readonly ObjectIdentifier DerivedKeyAlias = DerivedKeyAlternate;
    internal static readonly ObjectIdentifier BaseKeyExtendedAlias = DerivedKeyExtended;
}
[Serializable]
internal sealed class SessionState : PdfObject {
    public SessionState() : base()
    {
    }
    [SpecialName]public PdfConformance2 SourceSet()
	{
		return this.sourceSet;
	}

	[SpecialName]public void SourceSet(PdfConformance2 value)
	{
		this.sourceSet = value;
	}

	[SpecialName]public ColorMode2 SourceInfo()
	{
		return this.sourceInfo;
	}

	[SpecialName]public void SourceInfo(ColorMode2 value)
	{
		this.sourceInfo = value;
	}

	[SpecialName]public bool IsActive()
	{
		return this.isActive;
	}

	[SpecialName]public void IsActive(bool value)
	{
		this.isActive = value;
	}

	/// <summary>
	/// Only checks the writer and emits two fixed strings in this order. It neither reads nor
	/// changes the conformance, color mode or active flag.
	/// </summary>
	public void Initialize(CompressingWriter value)
	{
		if (value == null)
		{
			throw new Exception(StringResolver.Decode(-75901133));
		}
		value.WriteString(StringResolver.Decode(-75673258));
		value.WriteString(StringResolver.Decode(-75665965));
	}

	private PdfConformance2 sourceSet;

    private ColorMode2 sourceInfo;

    /// <summary>
    /// A new state counts as active until IsActive(false) is called.
    /// </summary>
    private bool isActive = true;
}
internal abstract class CommandHandler
{
    public abstract void Execute(ObjectStreamParser parser);
    private static Dictionary<string, CommandHandler> handlers;
    /// <summary>
    /// The static constructor fills the table before the first call to IsRegistered or Find, so
    /// neither can see an empty table.
    /// </summary>
    static CommandHandler() => RegisterHandlers();
    /// <summary>
    /// Dictionary lookups throw ArgumentNullException for a null name, here and in Find.
    /// </summary>
    public static bool IsRegistered(string name) => handlers.ContainsKey(name);
    /// <summary>
    /// Unknown names give null instead of throwing, so callers must check the result before calling
    /// Execute.
    /// </summary>
    public static CommandHandler Find(string name) => handlers.TryGetValue(name, out var handler) ? handler : null;
    private static void RegisterHandlers() {
        // Keys are set through the indexer, so a repeated key would silently replace the earlier
        // handler instead of throwing. Each entry is one instance shared by every lookup, and a
        // class listed under two names gets two separate instances.
        handlers = new Dictionary<string, CommandHandler>();
        handlers[StringResolver.Decode(-75589001)] = new DocumentNodeProcessor();
        handlers[StringResolver.Decode(-75589117)] = new CommandHandlerA();
        handlers[StringResolver.Decode(-75589089)] = new EndMarkerWaiter();
        handlers[StringResolver.Decode(-75589075)] = new FlushCommandHandler();
        handlers[StringResolver.Decode(-75589059)] = new ElementAppender();
        handlers[StringResolver.Decode(-75588669)] = new ResetHandler();
        handlers[StringResolver.Decode(-75588655)] = new CommandHandlerB();
        handlers[StringResolver.Decode(-75588625)] = new CommandHandlerC();
        handlers[StringResolver.Decode(-75588612)] = new RequestHandler();
        handlers[StringResolver.Decode(-75517252)] = new ExpressionVisitor();
        handlers[StringResolver.Decode(-75588725)] = new ActionWriter();
        handlers[StringResolver.Decode(-75588729)] = new StackPopOperation();
        handlers[StringResolver.Decode(-75588707)] = new SwapOperator();
        handlers[StringResolver.Decode(-75588696)] = new CommandHandlerD();
        handlers[StringResolver.Decode(-75588698)] = new IndexAccessor();
        handlers[StringResolver.Decode(-75564224)] = new ElementEndAppender();
        handlers[StringResolver.Decode(-75598924)] = new VisitorAdapter();
        handlers[StringResolver.Decode(-75588938)] = new AffirmativeFilter();
        handlers[StringResolver.Decode(-75589041)] = new AffirmativeFilter();
        handlers[StringResolver.Decode(-75588676)] = new NullVisitor();
        handlers[StringResolver.Decode(-75574222)] = new ResourceNames();
        handlers[StringResolver.Decode(-75684627)] = new ResourceNames();
        handlers[StringResolver.Decode(-75588785)] = new ItemReader();
        handlers[StringResolver.Decode(-75588795)] = new IndexedStoreOperation();
        handlers[StringResolver.Decode(-75575528)] = new BlockOperator();
        handlers[StringResolver.Decode(-75588781)] = new BlockOperator();
        handlers[StringResolver.Decode(-75588760)] = new CommandHandlerE();
        handlers[StringResolver.Decode(-75588743)] = new PageCountRecorder();
        handlers[StringResolver.Decode(-75588854)] = new ValueStackWriter();
        handlers[StringResolver.Decode(-75588863)] = new ItemWriter();
        handlers[StringResolver.Decode(-75588842)] = new CommandHandlerF();
        handlers[StringResolver.Decode(-75588830)] = new CommandHandlerG();
        handlers[StringResolver.Decode(-75588805)] = new CommandHandlerH();
        handlers[StringResolver.Decode(-75588255)] = new AttributeApplier();
    }
}
internal sealed class TitleStyle : FontBase {
	[SpecialName]public override float LineHeight()
	{
		// Ascent minus descent is 1.01 + 0.293 = 1.303 times the size, matching the line height
		// with zero spacing. At size 10 this gives line height 13.03, ascent 10.1 and descent
		// -2.93.
		float num = 1.303f;
		return num * this.FontSize();
	}

	[SpecialName]public override int[] GetCharWidths()
	{
		// Character widths come from a shared lookup table rather than from the font created
		// below.
		return LookupTables3.StandardWidths;
	}

	[SpecialName]public override string GetDefaultName()
	{
		return StringResolver.Decode(-75598736);
	}

	[SpecialName]protected internal override float Ascent()
	{
		float num = 1.01f;
		return num * this.FontSize();
	}

	[SpecialName]protected internal override float Descent()
	{
		float num = -0.293f;
		return num * this.FontSize();
	}

	[SpecialName]protected internal override float Spacing()
	{
		return 0f;
	}

	public override Font CreateFont()
	{
		// Uses the same name that GetDefaultName returns, always in regular style and at the
		// current size.
		return new Font(StringResolver.Decode(-75598736), this.FontSize(), FontStyle.Regular);
	}

	/// <summary>
	/// Left empty, so this font writes no encoding entry.
	/// </summary>
	protected override void WriteEncodingEntry()
	{
	}
}
internal sealed class PageSettings2
{
    /// <summary>
    /// Defaults are visible, an empty label and the page area, and each stays in place unless
    /// LoadFromXml finds its attribute.
    /// </summary>
    private bool isHidden;
    private string label = string.Empty;
    private PageArea area = PageArea.PageArea;
    internal bool IsHidden() => isHidden;
    internal void IsHidden(bool value) {
        isHidden = value;
    }
    internal string Label() => label;
    internal void Label(string value) {
        label = value;
    }
    internal PageArea Area() => area;
    internal void Area(PageArea value) {
        area = value;
    }
    /// <summary>
    /// Expects an element node, because XmlNode.Attributes is null for other node types and the
    /// first lookup would then throw. Each attribute is optional, and a missing one keeps the
    /// current value.
    /// </summary>
    internal void LoadFromXml(XmlNode node) {
        if (node.Attributes[StringResolver.Decode(-75693947)] != null) {
            Label(node.Attributes[StringResolver.Decode(-75693947)].Value);
        }
        if (node.Attributes[StringResolver.Decode(-75950267)] != null) {
            string areaValue = node.Attributes[StringResolver.Decode(-75950267)].Value;
            // An area value matching neither string leaves the area unchanged.
            if (areaValue == StringResolver.Decode(-75950230)) {
                Area(PageArea.PageArea);
            }
            else if (areaValue == StringResolver.Decode(-75950235)) {
                Area(PageArea.ContentArea);
            }
        }
        // Only a value that parses to exactly 1 hides the page. An empty value is skipped, and
        // another integer such as 0 leaves the flag as it was rather than clearing it. Non-numeric
        // text makes int.Parse throw a FormatException.
        if (node.Attributes[StringResolver.Decode(-75950325)] != null && node.Attributes[StringResolver.Decode(-75950325)].Value is string s2 && !s2.Equals(string.Empty) && int.Parse(s2) == 1) {
            IsHidden(true);
        }
    }
}
internal sealed class PageWriter : PathBuilder3
{
    public override void Execute(ContentParser2 parser)
    {
        // The steps must run in this order, because each one consumes from the same operand stack.
        PathBuilder3.RestoreState(parser, 1);
        // The top operand is read as the integer passed to AddPathSegment, and the operand beneath
        // it is then popped and discarded.
        int x = parser.GetOperandStack().PopInt();
        PathBuilder3.AddPathSegment(parser, 0, x);
        parser.GetOperandStack().Pop();
    }
}
