/*
 * Base class for elements that place text on pages and read their settings from a keyed attribute
 * store, falling back to lazily created defaults. Every Add method leads to LayoutText. LayoutText
 * builds a ContentBlock anchored at x, y, sets a 5000-unit box around the anchor from the
 * horizontal and vertical alignment, and hands the block to mft. The object tree behind key 108 is
 * created only once the render context allows it. Disposal is delegated to ReleaseResources.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;

internal abstract partial class TextElement<T> : StyleBuilder2<T>, IDisposable where T : IElementSource
{
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	protected internal Context renderContext;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	protected internal FontCache fontCache;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	protected internal ResourceRegistry2 styleSet;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	protected internal IAccessChecker layoutMetrics;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	protected internal PlacementSearch layoutTree;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private ObjectTree objectTree;

	protected internal abstract PlacementSearch CreateLayout();

	public abstract void ReleaseResources();

	/// <summary>
	/// This flag is passed to ObjectTree when the tree is created.
	/// </summary>
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	protected internal bool cacheEnabled = true;
	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	protected internal IList<INode> listeners = new List<INode>();

	protected TextElement()
	{
	}

	/// <summary>
	/// Returns the value under key 91 only when it is a ResourceRegistry2; otherwise returns null.
	/// </summary>
	public virtual ResourceRegistry2 GetStyle()
	{
		object value = this.Get<object>(91);
		if (value is ResourceRegistry2)
		{
			return (ResourceRegistry2)value;
		}
		return null;
	}

	public virtual void SetStyle(ResourceRegistry2 style)
	{
		ltc(91, style);
	}

	public override bool Get(int key)
	{
		return ContainsKey(key);
	}

	public override bool ContainsKey(int key)
	{
		return attributes.ContainsKey(key);
	}

	public override TValue Get<TValue>(int key)
	{
		return ContainsKey<TValue>(key);
	}

	/// <summary>
	/// Supplies defaults for keys that have no stored value. The font cache, style set and layout
	/// metrics are created once and then reused. Keys 24, 71, 72 and 61 yield constant values, and
	/// unknown keys yield null.
	/// </summary>
	public override TValue ReadFallback<TValue>(int key)
	{
		try
		{
			switch (key)
			{
				case 20:
					if (fontCache == null)
					{
						fontCache = FontFactory.abaa();
					}
					return (TValue)(object)fontCache;
				case 91:
					if (styleSet == null)
					{
						styleSet = new ResourceRegistry2();
					}
					return (TValue)(object)styleSet;
				case 62:
					if (layoutMetrics == null)
					{
						layoutMetrics = new DefaultLayoutMetrics();
					}
					return (TValue)(object)layoutMetrics;
				case 24:
					return (TValue)(object)Dimension.pth(12f);
				case 108:
					return (TValue)(object)GetObjectTree();
				case 71:
					return (TValue)(object)0;
				case 72:
					return (TValue)(object)0f;
				case 61:
					return (TValue)(object)0.75f;
				default:
					return (TValue)(object)null;
			}
		}
		catch (IOException e)
		{
			// An IOException raised while building a default is rethrown inside a general
			// Exception, with the original kept as the inner exception.
			throw new Exception(e.ToString(), e);
		}
	}

	public virtual PlacementSearch GetLayout()
	{
		return CreateLayout();
	}

	public virtual T AddText(string text, float x, float y, Alignment? alignment)
	{
		return AddTextWithOffset(text, x, y, alignment, 0f);
	}

	public virtual T AddTextWithOffset(string text, float x, float y, Alignment? alignment, float rotation)
	{
		return AddLabel(text, x, y, alignment, VerticalPosition.BOTTOM, rotation);
	}

	public virtual T AddLabel(string text, float x, float y, Alignment? alignment, VerticalPosition? verticalPosition, float rotation)
	{
		// The text is wrapped in a TextContent and placed on the page that renderContext.hvq()
		// reports.
		TextContent content = new TextContent(text).poo(1f).adog(0f);
		return LayoutText(content, x, y, renderContext.hvq(), alignment, verticalPosition, rotation);
	}

	public virtual T AddWrappedLabel(string text, float x, float y, Alignment? alignment, VerticalPosition? verticalPosition, float rotation)
	{
		// Works like AddLabel, except that layout is set to YES on the content.
		TextContent content = new TextContent(text).poo(1f).adog(0f).SetLayout(LayoutSettings.YES);
		return LayoutText(content, x, y, renderContext.hvq(), alignment, verticalPosition, rotation);
	}

	public virtual T AddTextBox(TextContent content, float x, float y, Alignment? alignment)
	{
		return LayoutText(content, x, y, renderContext.hvq(), alignment, VerticalPosition.BOTTOM, 0f);
	}

	public virtual T AddTextBoxAligned(TextContent content, float x, float y, Alignment? alignment, VerticalPosition? verticalPosition)
	{
		return LayoutText(content, x, y, renderContext.hvq(), alignment, verticalPosition, 0f);
	}

	public virtual T LayoutText(TextContent content, float x, float y, int pageNumber, Alignment? alignment, VerticalPosition? verticalPosition, float rotation)
	{
		ContentBlock block = new ContentBlock();
		block.SetAlignment(alignment).ados(verticalPosition);
		if (rotation != 0f)
		{
			block.adoy(rotation);
		}
		block.ltc(58, x);
		block.ltc(59, y);

		// The block is a fixed 5000-unit box whose edge is shifted so the anchor sits at the
		// requested alignment. For example, x 100 with CENTER gives left -2400, so the box spans
		// -2400 to 2600 around 100. RIGHT gives left -4900. LEFT or null keeps left at x.
		float size = 5000f;
		float left = x;
		float bottom = y;
		if (alignment == Alignment.CENTER)
		{
			left = x - size / 2f;
			content.SetBrush(Brush.CENTER);
		}
		else if (alignment == Alignment.RIGHT)
		{
			left = x - size;
			content.SetBrush(Brush.RIGHT);
		}

		// The bottom edge is shifted the same way: MIDDLE lowers it by 2500 and TOP by 5000, while
		// BOTTOM or null keeps it at y.
		if (verticalPosition == VerticalPosition.MIDDLE)
		{
			bottom = y - size / 2f;
		}
		else if (verticalPosition == VerticalPosition.TOP)
		{
			bottom = y - size;
		}

		// Page 0 is treated as page 1.
		if (pageNumber == 0)
		{
			pageNumber = 1;
		}
		block.SetSpacing(pageNumber, left, bottom, size).adpj(size);
		// Property 33 gets a default through poo(1f) only when the content has no value for it.
		if (((AttributedElement<TextContent>)content).ltc<ShapeProperty>(33) == null)
		{
			content.poo(1f);
		}
		block.AddRun((IShape)content.adoh(0f, 0f, 0f, 0f));
		block.GetContext().hkp(StringTable.qdu(-1702924156));
		mft(block);
		return (T)(object)this;
	}

	/// <summary>
	/// Returns the cached tree when one exists. A new tree is made only when renderContext.hwe() is
	/// true, so this method can return null.
	/// </summary>
	private ObjectTree GetObjectTree()
	{
		if (objectTree != null || !renderContext.hwe())
		{
			return objectTree;
		}
		objectTree = new ObjectTree(renderContext, cacheEnabled);
		return objectTree;
	}

	void IDisposable.Dispose()
	{
		ReleaseResources();
	}
}
