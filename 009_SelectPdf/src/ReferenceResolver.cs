/*
 * Static lookups that return a canvas's current drawing target as a page or as a page element,
 * throwing NotSupportedException when the target has another type. Both throw with the same
 * resolved message, so the exception alone does not show which lookup failed.
 */
using System;

/// <summary>
/// Resolves the current drawing target of a canvas.
/// </summary>
internal abstract class ReferenceResolver : DiagramElement
{
	/// <summary>
	/// Gets the page the canvas draws on
	/// </summary>
	////
	//// <param name="canvas">The PageCanvas of canvas.</param>
	//// <returns>The PdfPage4</returns>
	internal static PdfPage4 GetJv(PageCanvas canvas)
	{
		PdfPage4 element = canvas.GetCurrentTarget() as PdfPage4;
		if (element == null)
		{
			throw new NotSupportedException(StringResolver.Decode(-75594565));
		}

		return element;
	}

	/// <summary>
	/// Gets the page element the canvas draws on
	/// </summary>
	////
	//// <param name="canvas">The PageCanvas of canvas.</param>
	//// <returns>The PageElement</returns>
	internal static PageElement GetCff(PageCanvas canvas)
	{
		PageElement element = canvas.GetCurrentTarget() as PageElement;
		if (element == null)
		{
			throw new NotSupportedException(StringResolver.Decode(-75594565));
		}

		return element;
	}
}
