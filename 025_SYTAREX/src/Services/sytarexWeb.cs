using System;
using System.Collections;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;

namespace SYTAREX.Services
{
    public class sytarexWeb
    {
        public enum LangPair
        {
            EnglishToGerman,
            EnglishToSpanish,
            EnglishToFrench,
            EnglishToItalian,
            EnglishToPortuguese,
            EnglishToJapanese,
            EnglishToKorean,
            EnglishToRussian,
            EnglishToChineseSimplified,
            GermanToEnglish,
            GermanToFrench,
            SpanishToEnglish,
            FrenchToEnglish,
            FrenchToGerman,
            ItalianToEnglish,
            PortugueseToEnglish,
            JapaneseToEnglish,
            KoreanToEnglish,
            ChineseSimplifiedToEnglish,
            None
        }

        private static string LangPairConst(LangPair LangPair)
        {
            switch (LangPair)
            {
                case LangPair.ChineseSimplifiedToEnglish:
                    return "zh-CN%7Cen";
                case LangPair.EnglishToChineseSimplified:
                    return "en%7Czh-CN";
                case LangPair.EnglishToFrench:
                    return "en%7Cfr";
                case LangPair.EnglishToGerman:
                    return "en%7Cde";
                case LangPair.EnglishToItalian:
                    return "en%7Cit";
                case LangPair.EnglishToJapanese:
                    return "en%7Cja";
                case LangPair.EnglishToKorean:
                    return "en%7Cko";
                case LangPair.EnglishToRussian:
                    return "en%7Cru";
                case LangPair.EnglishToPortuguese:
                    return "en%7Cpt";
                case LangPair.EnglishToSpanish:
                    return "en%7Ces";
                case LangPair.FrenchToEnglish:
                    return "fr%7Cen";
                case LangPair.FrenchToGerman:
                    return "fr%7Cde";
                case LangPair.GermanToEnglish:
                    return "de%7Cen";
                case LangPair.GermanToFrench:
                    return "de%7Cfr";
                case LangPair.ItalianToEnglish:
                    return "it%7Cen";
                case LangPair.JapaneseToEnglish:
                    return "ja%7Cen";
                case LangPair.KoreanToEnglish:
                    return "ko%7Cen";
                case LangPair.PortugueseToEnglish:
                    return "pt%7Cen";
                case LangPair.SpanishToEnglish:
                    return "es%7Cen";
                default:
                    return "en%7Cde";
            }
        }

        private static string TranslateString(string SourceString, LangPair langPair)
        {
            try
            {
                var URL = "http://translate.google.com/translate_t?text=" +
                          Uri.EscapeDataString(SourceString) +
                          "&langpair=" +
                          LangPairConst(langPair);


                var HTML = DownloadURL(URL);

                string[] tags = GetTagsByName("div", HTML);

                Regex re = new Regex(@"<(?<tag>.*).*>(?<text>.*)</\k<tag>>");
                Match match = re.Match(tags[2]);

                return ISOtoASCII(match.Groups["text"].Value);

            }
            catch
            {
                return string.Empty;
            }

        }

        public static string DownloadURL(string URL)
        {
            var sURL = URL;
            var reqGet = (HttpWebRequest)WebRequest.Create(sURL);

            reqGet.Method = "GET";
            reqGet.ContentType = "application/x-www-form-urlencoded";
            reqGet.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)";
            reqGet.Proxy = WebRequest.DefaultWebProxy;
            reqGet.Proxy.Credentials = CredentialCache.DefaultCredentials;

            using (var respGet = (HttpWebResponse)reqGet.GetResponse())
            using (var output = respGet.GetResponseStream())
            using (var reader = new StreamReader(output, Encoding.UTF8))
            {
                return reader.ReadToEnd();
            }
        }

        public static string Translate(string SourceString, LangPair langPair)
        {
            if (SourceString.Contains(Environment.NewLine))
            {
                var strings = SourceString.Split(new string[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
                for (var i = 0; i < strings.Length; i++)
                {
                    strings[i] = Translate(strings[i], langPair);
                }
                return String.Join(System.Environment.NewLine, strings);
            }

            return TranslateString(SourceString, langPair);


        }
        public string[] GetAllTags(string Source)
        {
            string strRegex = @"<(?<Comment>!?)(?<Tag>[^>/\s]+)(>|\s+[^>]*>)";

            MatchCollection tagMatches = Regex.Matches(Source, strRegex, RegexOptions.Singleline | RegexOptions.IgnoreCase);

            ArrayList al = new ArrayList();

            int i;
            for (i = 0; i < tagMatches.Count; i++)
            {
                string strTagName;
                if (tagMatches[i].Groups["Comment"].Value == string.Empty)
                {
                    strTagName = tagMatches[i].Groups["Tag"].Value;
                }
                else
                {
                    strTagName = "!";
                }

                var strTag = GetTagByName(strTagName, Source.Substring(tagMatches[i].Groups["Tag"].Index - 1));
                al.Add(strTag);
            }

            return (string[])al.ToArray(typeof(string));
        }
        private static string GetExpressionForTagContents(string strTagName)
        {
            string strResult;

            if (strTagName == "!")
            {
                strResult = @"<!.*?-->";
            }
            else if (string.Compare(strTagName, "!doctype", true) == 0)
            {
                strResult = @"<!doctype.*?>";
            }
            else if (string.Compare(strTagName, "br", true) == 0)
            {
                strResult = @"<br\s*/?\s*>";
            }
            else
            {
                strResult = @"<(" +
                    strTagName +
                    @")(>|\s+[^>]*>).*?</\1\s*>";
            }

            return strResult;
        }


        public static string[] GetTagsByName(string TagName, string Source)
        {
            var options = RegexOptions.Singleline | RegexOptions.IgnoreCase;

            string strRegex;

            if (TagName != "!")
            {
                Source = StripComments(Source);
                strRegex = "<(?<TagName>" + TagName + @")(>|\s+[^>]*>)";
            }
            else
            {
                strRegex = @"<(?<TagName>" + TagName + @")--";
            }

            MatchCollection tagMatches = Regex.Matches(Source, strRegex, options);

            ArrayList al = new ArrayList();

            foreach (Match m in tagMatches)
            {
                al.Add(GetTagByName(TagName, Source.Substring(m.Groups["TagName"].Index - 1)));
            }

            return (string[])al.ToArray(typeof(string));
        }

        private static string GetTagByName(string strTagName, string strSource)
        {

            var strRegex = GetExpressionForTagContents(strTagName);

            // this is used if the closing tag is not present for this instance of the tag,
            // if we don't understand it, we'll just grab the text until the next tag starts.
            string strRegex2 = @"<" + strTagName + @"(>|\s+[^>]*>)[^<]";

            var options = RegexOptions.Singleline | RegexOptions.IgnoreCase;

            var tagContentsMatch = Regex.Match(strSource, strRegex, options);

            string strResult;

            if (tagContentsMatch.Value == string.Empty)
            {
                tagContentsMatch = Regex.Match(strSource, strRegex2, options);
                if (tagContentsMatch == null)
                {
                    strResult = strSource;
                }
                else
                {
                    strResult = tagContentsMatch.Value;
                }
            }
            else
            {
                strResult = tagContentsMatch.Value;
            }
            return strResult;
        }
        private static string StripComments(string strSource)
        {
            var commentRegex = new Regex(GetExpressionForTagContents("!"));
            return commentRegex.Replace(strSource, string.Empty);
        }

        /// <summary>
        /// Replaces special ISO characters with the equivalent ASCII representation
        /// </summary>
        private static string ISOtoASCII(string strText)
        {
            var options = RegexOptions.Singleline | RegexOptions.IgnoreCase;

            string str;
            var textConversions = Properties.Resources.SpecialChars.Split(new string[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries);
            foreach (var sConversion in textConversions)
            {
                str = sConversion.Substring(0, sConversion.IndexOf(" ")).Trim();
                var strRep = sConversion.Substring(sConversion.IndexOf(" ")).Trim();
                strText = Regex.Replace(strText, str, strRep, options);
            }

            return strText;
        }

        public static string Head(string Source)
        {
            return GetTagByName("Head", Source);
        }

        public static string Title(string Source)
        {
            var strHead = StripComments(Source);

            strHead = GetTagByName("Title", strHead);

            // do a final cleaning of the Title Element to remove the open and closing tags.
            string strRegEx = "<[^>]*>";
            strHead = Regex.Replace(strHead, strRegEx, string.Empty);

            return (strHead.Trim());
        }

        public static string Body(string Source)
        {
            var strBody = GetTagByName("Body", Source);

            if (strBody == string.Empty)
            {
                strBody = Source;
            }
            return strBody;
        }

        public static string Text(string Source)
        {
            var options = RegexOptions.Singleline | RegexOptions.IgnoreCase;

            string strBody;

            strBody = Body(Source);

            strBody = StripComments(strBody);

            //regex for Script contents
            string strRegex = GetExpressionForTagContents("SCRIPT");

            strBody = Regex.Replace(strBody, strRegex, string.Empty, options);

            strRegex = "<[^>]*>";
            strBody = Regex.Replace(strBody, strRegex, " ", options);

            strBody = ISOtoASCII(strBody);

            //replace the ampersand with the literal once we've done all the tags
            strBody = Regex.Replace(strBody, "&amp;", "&", options);

            //remove spaces
            MatchCollection mc;
            do
            {
                strBody = Regex.Replace(strBody, @"\s\s", " ");
                mc = Regex.Matches(strBody, @"\s\s");
            } while (mc.Count > 0);

            return (strBody.Trim());
        }
    }
}
