/*
 * Builds the default label settings: a dotted leader of length 6 and single-line text. Unless the
 * document targets PDF/A-1a or PDF/A-1b, it also adds a title with its own font and colour and six
 * per-level entry styles. All defaults are applied in the constructor through the class's own
 * setters. The conformance check reads the static PdfDocument2.conformance at construction time,
 * so a later change to it does not affect instances already built.
 */
using System.Resources;

namespace Select.Pdf
{
	internal sealed partial class ChartLabelStyles
	{
		public enum DashStyle2
		{
			None = 0,
			Dot = 46,
			Dash = 45,
			Solid = 95
		}

		private string text;

		private TextAlignment alignment;

		private DashStyle2 dashStyle;

		private int dashLength;

		private bool multiline;

		private char leaderChar;

		private char fillChar;

		private int indent;

		private bool autoNumber;

		/// <summary>
		/// Both holders exist from construction, so the constructor can call GetTitleStyle()
		/// directly; under PDF/A-1 they keep whatever state a new ComponentHolder has.
		/// </summary>
		private ComponentHolder titleStyle = new ComponentHolder();

		private ComponentHolder entryStyle = new ComponentHolder();

		private bool visible = true;

		private bool expanded;

		private PlacedItem placement;

		private float lineSpacing;

		private PdfPage3 page;

		private PdfPage4 targetPage;

		/// <summary>
		/// One style per nesting level, index 0 being the top level; stays empty when the PDF/A-1
		/// branch skips filling it.
		/// </summary>
		private System.Collections.Generic.List<ComponentHolder> levelStyles = new System.Collections.Generic.List<ComponentHolder>();

		public ChartLabelStyles()
		{
			SetDashStyle(DashStyle2.Dot);
			SetDashLength(6);
			SetMultiline(value: false);
			if (PdfDocument2.conformance != PdfConformance.Pdf_A1B && PdfDocument2.conformance != PdfConformance.Pdf_A1A)
			{
				SetTitle(StringResolver.Decode(-75618282));
				GetTitleStyle().SetChannel(new StandardFontMetrics(Standard14Font.TimesRoman, 16f, FontStyle2.Regular));
				GetTitleStyle().SetSecondary(ColorBrushCache.GetDarkBlue());
				SetAlignment(TextAlignment.Left);
				// Levels get 11.5, 9.5, then 8 points for levels three to six, with only level
				// four in italic, all black with Bounds(0, 0, 2, 2).
				ComponentHolder style = new ComponentHolder();
				style.SetChannel(new StandardFontMetrics(Standard14Font.TimesRoman, 11.5f, FontStyle2.Regular));
				style.SetSecondary(ColorBrushCache.GetBlack());
				style.SetOptions(new Bounds(0f, 0f, 2f, 2f));
				levelStyles.Add(style);
				style = new ComponentHolder();
				style.SetChannel(new StandardFontMetrics(Standard14Font.TimesRoman, 9.5f, FontStyle2.Regular));
				style.SetSecondary(ColorBrushCache.GetBlack());
				style.SetOptions(new Bounds(0f, 0f, 2f, 2f));
				levelStyles.Add(style);
				style = new ComponentHolder();
				style.SetChannel(new StandardFontMetrics(Standard14Font.TimesRoman, 8f, FontStyle2.Regular));
				style.SetSecondary(ColorBrushCache.GetBlack());
				style.SetOptions(new Bounds(0f, 0f, 2f, 2f));
				levelStyles.Add(style);
				style = new ComponentHolder();
				style.SetChannel(new StandardFontMetrics(Standard14Font.TimesRoman, 8f, FontStyle2.Italic));
				style.SetSecondary(ColorBrushCache.GetBlack());
				style.SetOptions(new Bounds(0f, 0f, 2f, 2f));
				levelStyles.Add(style);
				style = new ComponentHolder();
				style.SetChannel(new StandardFontMetrics(Standard14Font.TimesRoman, 8f, FontStyle2.Regular));
				style.SetSecondary(ColorBrushCache.GetBlack());
				style.SetOptions(new Bounds(0f, 0f, 2f, 2f));
				levelStyles.Add(style);
				style = new ComponentHolder();
				style.SetChannel(new StandardFontMetrics(Standard14Font.TimesRoman, 8f, FontStyle2.Regular));
				style.SetSecondary(ColorBrushCache.GetBlack());
				style.SetOptions(new Bounds(0f, 0f, 2f, 2f));
				levelStyles.Add(style);
			}
		}
	}
}
