/*
 * Holds view-scaling settings: two flags, page and container sizes, an optional content size, a
 * layout-viewport flag, four scale values and a user-scale flag. The accessor names differ from
 * the fields; for example, SetSpeed stores the initial scale. CopyTo moves values into another
 * state and shares its Vector references. Clone builds a new state and replaces those references
 * with ilh() results. CopyFrom keeps the target's own vectors and passes the source's to ilg on
 * them.
 */
using System;
using System.Collections.Generic;

internal sealed class PlaybackState
{
	private bool m_pageFit;
	private bool m_stretchEnabled;
	private Vector m_pageSize;
	private Vector m_containerSize;
	private Vector m_contentSize;
	private bool m_viewportSizeAsLayoutViewportSize;
	private float m_initialScale;
	private float m_maximumScale;
	private float m_minimumScale;
	private float m_javascriptScale;
	private bool m_userScaleable;

	internal PlaybackState()
	{
		// All scale values start at 0 and the layout flag starts at true; the content size stays
		// null until SetTertiary is called.
		m_pageFit = false;
		m_stretchEnabled = false;
		m_pageSize = new Vector();
		m_containerSize = new Vector();
		m_viewportSizeAsLayoutViewportSize = true;
		m_initialScale = 0;
		m_maximumScale = 0;
		m_minimumScale = 0;
		m_javascriptScale = 0;
		m_userScaleable = false;
	}

	internal PlaybackState(bool pageFit, bool stretchEnabled, Vector pageSize, Vector containerSize)
	{
		m_pageFit = pageFit;
		m_stretchEnabled = stretchEnabled;
		m_pageSize = pageSize;
		m_containerSize = containerSize;
		m_viewportSizeAsLayoutViewportSize = true;
		m_initialScale = 0;
		m_maximumScale = 0;
		m_minimumScale = 0;
		m_javascriptScale = 0;
		m_userScaleable = false;
	}

	public void CopyTo(PlaybackState ios)
	{
		ios.m_pageFit = m_pageFit;
		ios.m_stretchEnabled = m_stretchEnabled;
		// These assign references, so after CopyTo both states hold the same page and container
		// Vector objects, and a change made through either one is seen by both.
		ios.m_pageSize = m_pageSize;
		ios.m_containerSize = m_containerSize;
		ios.SetTertiary(m_contentSize);
		ios.SetVisible(m_viewportSizeAsLayoutViewportSize);
		ios.SetSpeed(m_initialScale);
		ios.SetOffset(m_maximumScale);
		ios.SetScale(m_minimumScale);
		ios.SetOpacity(m_javascriptScale);
		ios.SetHidden(m_userScaleable);
	}

	public static PlaybackState Clone(PlaybackState ios)
	{
		PlaybackState d2 = new PlaybackState();
		ios.CopyTo(d2);
		// The references shared by CopyTo are replaced by ilh() results; the content size is
		// handled only when present, so a null one stays null.
		d2.m_pageSize = ios.m_pageSize.ilh();
		d2.m_containerSize = ios.m_containerSize.ilh();

		if (ios.m_contentSize != null)
			d2.SetTertiary(ios.m_contentSize.ilh());

		return d2;
	}

	public static void CopyFrom(PlaybackState aThis, PlaybackState other)
	{
		aThis.m_pageFit = other.m_pageFit;
		aThis.m_stretchEnabled = other.m_stretchEnabled;
		// The target's field references do not change, so a Vector returned earlier by GetPrimary
		// or GetSecondary is still the one held.
		aThis.m_pageSize.ilg(other.m_pageSize);
		aThis.m_containerSize.ilg(other.m_containerSize);

		// A null source content size leaves the target's value unchanged, and a null target
		// content size gets a new Vector before ilg.
		if (other.GetTertiary() != null)
		{
			if (aThis.GetTertiary() == null)
				aThis.SetTertiary(new Vector());
			aThis.GetTertiary().ilg(other.GetTertiary());
		}

		aThis.SetVisible(other.m_viewportSizeAsLayoutViewportSize);
		aThis.SetSpeed(other.m_initialScale);
		aThis.SetOffset(other.m_maximumScale);
		aThis.SetScale(other.m_minimumScale);
		aThis.SetOpacity(other.m_javascriptScale);
		aThis.SetHidden(other.m_userScaleable);
	}

	internal Vector GetPrimary()
	{
		return m_pageSize;
	}

	internal Vector GetSecondary()
	{
		return m_containerSize;
	}

	internal void SetSecondary(Vector containerSize)
	{
		m_containerSize = containerSize;
	}

	internal Vector GetTertiary()
	{
		return m_contentSize;
	}

	internal void SetTertiary(Vector contentSize)
	{
		m_contentSize = contentSize;
	}

	internal void SetVisible(bool viewportSizeAsLayoutViewportSize)
	{
		m_viewportSizeAsLayoutViewportSize = viewportSizeAsLayoutViewportSize;
	}

	internal bool GetVisible()
	{
		return m_viewportSizeAsLayoutViewportSize;
	}

	internal bool GetActive()
	{
		return m_pageFit;
	}

	internal bool GetLocked()
	{
		return m_stretchEnabled;
	}

	internal float GetSpeed()
	{
		return m_initialScale;
	}

	internal void SetSpeed(float initialScale)
	{
		m_initialScale = initialScale;
	}

	internal float GetOffset()
	{
		return m_maximumScale;
	}

	internal void SetOffset(float maximumScale)
	{
		m_maximumScale = maximumScale;
	}

	internal float GetScale()
	{
		return m_minimumScale;
	}

	internal void SetScale(float minimumScale)
	{
		m_minimumScale = minimumScale;
	}

	internal float GetOpacity()
	{
		return m_javascriptScale;
	}

	internal void SetOpacity(float javascriptScale)
	{
		m_javascriptScale = javascriptScale;
	}

	internal bool GetHidden()
	{
		return m_userScaleable;
	}

	internal void SetHidden(bool userScaleable)
	{
		m_userScaleable = userScaleable;
	}
}
