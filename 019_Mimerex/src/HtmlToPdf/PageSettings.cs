/*
 * Holds page layout values: four margins in millimetres, the orientation and a page-numbering
 * flag. The default constructor keeps the field initialisers, which are left and right 10, top and
 * bottom 15, Portrait as the enum default, and numbering off. The string constructor overrides
 * only the settings it names. It throws on an unknown name or a bad value.
 */
using System;
using System.Text.RegularExpressions;

namespace Mimerex.HtmlToPdf
{
    public class PageSettings
    {
        public bool ShowPageNumbers;
        public int MarginLeft = 10;
        public int MarginRight = 10;
        public int MarginTop = 15;
        public int MarginBottom = 15;

        public enum Orientation { Portrait, Landscape }
        public Orientation PageOrientation;

        /// <summary>
        /// Creates default page settings.
        /// </summary>
        public PageSettings()
        {
        }

        /// <summary>
        /// Creates page settings from settings string.
        /// </summary>
        public PageSettings(string settings)
        {
            // matches one line of 'page settings'
            var matchRx = new Regex(@"(?<attr>[^=]*)=(?<value>[^;]*)(?:;|$)", RegexOptions.IgnoreCase);

            // Each match takes the text up to '=' as the name and the text up to the next ';' or
            // the end as the value. For example, "PageOrientation=Landscape;Margins=5,5,10,10"
            // yields two matches. An empty string yields none, so every default stays. A name
            // given twice is applied twice, and the later value wins.
            var mc = matchRx.Matches(settings);

            foreach (Match m in mc)
            {
                var attr = m.Groups["attr"].ToString();
                var value = m.Groups["value"].ToString();

                // Names and values are compared without regard to case. Spaces are not trimmed, so
                // " margins" reaches the default case and throws.
                switch (attr.ToLower())
                {
                    case "pageorientation":

                        switch (value.ToLower())
                        {
                            case "portrait":
                                PageOrientation = Orientation.Portrait;
                                break;
                            case "landscape":
                                PageOrientation = Orientation.Landscape;
                                break;
                            default:
                                throw new Exception("Unknown page orientation '" + value + "'");
                        }
                        break;

                    case "margins":

                        // The order is left, right, top, bottom; "5,6,7,8" sets MarginLeft 5,
                        // MarginRight 6, MarginTop 7 and MarginBottom 8.
                        var margins = value.Split(new char[] { ',' });

                        if (margins.Length != 4)
                        {
                            throw new Exception(
                                "Bad number of margins. Margins must be array of four whole numbers separated by comma.");
                        }
                        // The 1-based position selects the field and also appears in the error
                        // message.
                        int i = 1;
                        foreach (var margin in margins)
                        {
                            int number = 0;

                            // TryParse accepts negative numbers and surrounding whitespace, so "
                            // -3" becomes -3.
                            if (!int.TryParse(margin, out number))
                            {
                                throw new Exception(
                                    $"Margins must be whole numbers. Unknown number '{margin}' ({i}) in margins.");
                            }

                            switch (i)
                            {
                                case 1:
                                    MarginLeft = number;
                                    break;
                                case 2:
                                    MarginRight = number;
                                    break;
                                case 3:
                                    MarginTop = number;
                                    break;
                                case 4:
                                    MarginBottom = number;
                                    break;
                            }

                            i++;
                        }

                        break;

                    case "pagenumbering":

                        int pageNumbering = 0;

                        // Only 0 or 1 passes; for example, "2" and "yes" both throw.
                        if (!int.TryParse(value, out pageNumbering) || (pageNumbering < 0 || pageNumbering > 1))
                        {
                            throw new Exception("PageNumbering value must be 0 or 1.");
                        }

                        if (pageNumbering == 1)
                        {
                            ShowPageNumbers = true;
                        }
                        else
                        {
                            ShowPageNumbers = false;
                        }

                        break;

                    default:
                        throw new Exception("Unknown page settings '" + attr + "'");
                }
            }
        }
    }
}
