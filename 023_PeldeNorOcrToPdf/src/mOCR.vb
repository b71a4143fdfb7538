' Decides whether a PDF needs OCR and converts between display language names and the short
' language codes used to pick an OCR language. IsPdfScanned first asks IsPdfProtected about the
' file, then opens the file a second time and joins the text content of every page. An empty
' result after trimming counts as a scanned document. GetLangCodeFromName and GetLangNameFromCode
' are lookup tables that mirror each other, and both fall back to English for input they do not
' recognise. The public functions that use On Error send failures to subGlobalErrorHandler along
' with the numeric line label reported by Erl, and then return their type's default value.
Imports System.Text
Imports GemBox.Pdf
Imports GemBox.Pdf.Content
Imports GemBox.Pdf.Security
Imports GemBox.Pdf.Ocr
Imports GemBox.Document

''' <summary>
''' Being a Module, its public functions are shared and are called by name from anywhere in the
''' project without creating an instance.
''' </summary>
Public Module mOCR

    ''' <summary>
    ''' Returns True only when the document opens, is not protected, and its pages yield no text
    ''' once surrounding whitespace is removed. Returns False for protected files and, by default,
    ''' after any error. For example, a two-page file whose pages produce only spaces and line
    ''' breaks trims to an empty string and so counts as scanned. A single visible character
    ''' anywhere makes it count as not scanned.
    ''' </summary>
    Public Function IsPdfScanned(filePath As String) As Boolean
10:     On Error GoTo Err_Handler

        'Check if it is protected
20:     If IsPdfProtected(filePath) Then Exit Function

30:     Using document As PdfDocument = PdfDocument.Load(filePath)
40:         Dim allContent As StringBuilder = New StringBuilder()

            ' Visit each page and extract the text in its content stream.
50:         For Each page As PdfPage In document.Pages

                ' Parse page content to text.
60:             Dim pageContentString As String = page.Content.ToString()

                ' Add page content text.
70:             allContent.Append(pageContentString)
80:         Next

            ' Remove whitespace characters from the beginning and end of the extracted text.
90:         Dim extractedText As String = allContent.ToString().Trim()

            ' Check whether the PDF document contains any text content
100:        Return String.IsNullOrEmpty(extractedText)
        End Using

130:    Exit Function
' After reporting the error, control falls through to End Function and the result stays at the
' Boolean default, False. A document that cannot be loaded or read is therefore treated as not
' scanned. Erl supplies the last numeric label that ran, so a failure while reading a page's
' content reports 60 and a failure while opening the file reports 30.
Err_Handler:
140:    subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOCR.IsPdfScanned")
    End Function

    ''' <summary>
    ''' Loads the file only to inspect it; the Using block disposes the document before the result
    ''' is returned. It answers True when the loaded document carries an encryption setting, or when
    ''' loading fails because a password is required. It answers False for any other failure,
    ''' including a missing or unreadable file. In that case IsPdfScanned goes on to load the file
    ''' itself, hits the same failure, and ends in its own error handler. The caller, not this
    ''' function, decides what a protected result means: IsPdfScanned exits early with False.
    ''' </summary>
    Private Function IsPdfProtected(filePath As String) As Boolean
10:     Try
            ' Try to load the PdfDocument
20:         Using document As PdfDocument = PdfDocument.Load(filePath)
                ' Check if the document has an encryption object
                ' Check document security setting
30:             Return document.SaveOptions.Encryption IsNot Nothing
            End Using
        Catch ex As InvalidPdfPasswordException
            ' If an exception is thrown due to an invalid password, then the PDF is protected
60:         Return True
        Catch ex As Exception
            ' If any other exception is thrown, then assume the PDF is not protected
80:         Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps a display name, such as one picked from a language list, to its OCR language code. The
    ''' parameter has no declared type, so it arrives as Object and is compared against each string
    ''' case. The match is on the whole string, so a name with extra spaces or another spelling
    ''' matches no case and ends in the English default. Two names are accepted for each of Catalan
    ''' and Pashto, so both forms that GetLangNameFromCode can return for those languages map back
    ''' to the same code.
    ''' </summary>
    Public Function GetLangCodeFromName(strLangName) As String
10:     On Error GoTo Err_Handler

20:     Dim strLangCode As String = ""

30:     Select Case strLangName
            ' Cases are checked from top to bottom, and the first match assigns the code. Because
            ' each name appears in only one case, the order of the cases does not change the
            ' result.
            Case "Afrikaans"
40:             strLangCode = "afr"
50:         Case "Albanian"
60:             strLangCode = "sqi"
70:         Case "Amharic"
80:             strLangCode = "amh"
90:         Case "Arabic"
100:            strLangCode = "ara"
110:        Case "Armenian"
120:            strLangCode = "hye"
130:        Case "Assamese"
140:            strLangCode = "asm"
150:        Case "Azerbaijani"
160:            strLangCode = "aze"
170:        Case "Azerbaijani - Cyrilic"
180:            strLangCode = "aze_cyrl"
190:        Case "Basque"
200:            strLangCode = "eus"
210:        Case "Belarusian"
220:            strLangCode = "bel"
230:        Case "Bengali"
240:            strLangCode = "ben"
250:        Case "Bosnian"
260:            strLangCode = "bos"
270:        Case "Breton"
280:            strLangCode = "bre"
290:        Case "Bulgarian"
300:            strLangCode = "bul"
310:        Case "Burmese"
320:            strLangCode = "mya"
330:        Case "Catalan", "Catalan; Valencian"
340:            strLangCode = "cat"
350:        Case "Cebuano"
360:            strLangCode = "ceb"
370:        Case "Central Khmer"
380:            strLangCode = "khm"
390:        Case "Cherokee"
400:            strLangCode = "chr"
410:        Case "Chinese - Simplified"
420:            strLangCode = "chi_sim"
430:        Case "Chinese - Traditional"
440:            strLangCode = "chi_tra"
450:        Case "Corsican"
460:            strLangCode = "cos"
470:        Case "Croatian"
480:            strLangCode = "hrv"
490:        Case "Czech"
500:            strLangCode = "ces"
510:        Case "Danish"
520:            strLangCode = "dan"
530:        Case "Dutch"
540:            strLangCode = "nld"
550:        Case "Dzongkha"
560:            strLangCode = "dzo"
570:        Case "English"
580:            strLangCode = "eng"
590:        Case "Esperanto"
600:            strLangCode = "epo"
610:        Case "Estonian"
620:            strLangCode = "est"
630:        Case "Faroese"
640:            strLangCode = "fao"
650:        Case "Filipino (old - Tagalog)"
660:            strLangCode = "fil"
670:        Case "Finnish"
680:            strLangCode = "fin"
690:        Case "French"
700:            strLangCode = "fra"
710:        Case "Galician"
720:            strLangCode = "glg"
730:        Case "Georgian"
740:            strLangCode = "kat"
750:        Case "Georgian - Old"
760:            strLangCode = "kat_old"
770:        Case "German"
780:            strLangCode = "deu"
790:        Case "German - Fraktur"
800:            strLangCode = "frk"
810:        Case "Greek, Modern (1453-)"
820:            strLangCode = "ell"
830:        Case "Greek, Ancient (to 1453)"
840:            strLangCode = "grc"
850:        Case "Gujarati"
860:            strLangCode = "guj"
870:        Case "Haitian"
880:            strLangCode = "hat"
890:        Case "Hebrew"
900:            strLangCode = "heb"
910:        Case "Hindi"
920:            strLangCode = "hin"
930:        Case "Hungarian"
940:            strLangCode = "hun"
950:        Case "Icelandic"
960:            strLangCode = "isl"
970:        Case "Indonesian"
980:            strLangCode = "ind"
990:        Case "Inuktitut"
1000:           strLangCode = "iku"
1010:       Case "Irish"
1020:           strLangCode = "gle"
1030:       Case "Italian"
1040:           strLangCode = "ita"
1050:       Case "Italian - Old"
1060:           strLangCode = "ita_old"
1070:       Case "Japanese"
1080:           strLangCode = "jpn"
1090:       Case "Javanese"
1100:           strLangCode = "jav"
1110:       Case "Kannada"
1120:           strLangCode = "kan"
1130:       Case "Kazakh"
1140:           strLangCode = "kaz"
1150:       Case "Kirghiz"
1160:           strLangCode = "kir"
1170:       Case "Korean"
1180:           strLangCode = "kor"
1190:       Case "Korean (vertical)"
1200:           strLangCode = "kor_vert"
1210:       Case "Kurmanji (Kurdish - Latin Script)"
1220:           strLangCode = "kmr"
1230:       Case "Lao"
1240:           strLangCode = "lao"
1250:       Case "Latin"
1260:           strLangCode = "lat"
1270:       Case "Latvian"
1280:           strLangCode = "lav"
1290:       Case "Lithuanian"
1300:           strLangCode = "lit"
1310:       Case "Luxembourgish"
1320:           strLangCode = "ltz"
1330:       Case "Macedonian"
1340:           strLangCode = "mkd"
1350:       Case "Malay"
1360:           strLangCode = "msa"
1370:       Case "Malayalam"
1380:           strLangCode = "mal"
1390:       Case "Maltese"
1400:           strLangCode = "mlt"
1410:       Case "Maori"
1420:           strLangCode = "mri"
1430:       Case "Marathi"
1440:           strLangCode = "mar"
1450:       Case "English, Middle (1100-1500)"
1460:           strLangCode = "enm"
1470:       Case "French, Middle (ca.1400-1600)"
1480:           strLangCode = "frm"
1490:       Case "Mongolian"
1500:           strLangCode = "mon"
1510:       Case "Nepali"
1520:           strLangCode = "nep"
1530:       Case "Norwegian"
1540:           strLangCode = "nor"
1550:       Case "Occitan (post 1500)"
1560:           strLangCode = "oci"
1570:       Case "Oriya"
1580:           strLangCode = "ori"
1590:       Case "Pashto", "Pushto; Pashto"
1600:           strLangCode = "pus"
1610:       Case "Persian"
1620:           strLangCode = "fas"
1630:       Case "Polish"
1640:           strLangCode = "pol"
1650:       Case "Portuguese"
1660:           strLangCode = "por"
1670:       Case "Punjabi"
1680:           strLangCode = "pan"
1690:       Case "Quechua"
1700:           strLangCode = "que"
1710:       Case "Romanian"
1720:           strLangCode = "ron"
1730:       Case "Russian"
1740:           strLangCode = "rus"
1750:       Case "Sanskrit"
1760:           strLangCode = "san"
1770:       Case "Scottish Gaelic"
1780:           strLangCode = "gla"
1790:       Case "Serbian"
1800:           strLangCode = "srp"
1810:       Case "Serbian - Latin"
1820:           strLangCode = "srp_latn"
1830:       Case "Sindhi"
1840:           strLangCode = "snd"
1850:       Case "Sinhala"
1860:           strLangCode = "sin"
1870:       Case "Slovak"
1880:           strLangCode = "slk"
1890:       Case "Slovenian"
1900:           strLangCode = "slv"
1910:       Case "Spanish"
1920:           strLangCode = "spa"
1930:       Case "Spanish - Old"
1940:           strLangCode = "spa_old"
1950:       Case "Sundanese"
1960:           strLangCode = "sun"
1970:       Case "Swahili"
1980:           strLangCode = "swa"
1990:       Case "Swedish"
2000:           strLangCode = "swe"
2010:       Case "Syriac"
2020:           strLangCode = "syr"
2030:       Case "Tajik"
2040:           strLangCode = "tgk"
2050:       Case "Tamil"
2060:           strLangCode = "tam"
2070:       Case "Tatar"
2080:           strLangCode = "tat"
2090:       Case "Telugu"
2100:           strLangCode = "tel"
2110:       Case "Thai"
2120:           strLangCode = "tha"
2130:       Case "Tibetan"
2140:           strLangCode = "bod"
2150:       Case "Tigrinya"
2160:           strLangCode = "tir"
2170:       Case "Tonga"
2180:           strLangCode = "ton"
2190:       Case "Turkish"
2200:           strLangCode = "tur"
2210:       Case "Uighur"
2220:           strLangCode = "uig"
2230:       Case "Ukrainian"
2240:           strLangCode = "ukr"
2250:       Case "Urdu"
2260:           strLangCode = "urd"
2270:       Case "Uzbek"
2280:           strLangCode = "uzb"
2290:       Case "Uzbek - Cyrilic"
2300:           strLangCode = "uzb_cyrl"
2310:       Case "Vietnamese"
2320:           strLangCode = "vie"
2330:       Case "Welsh"
2340:           strLangCode = "cym"
2350:       Case "Western Frisian"
2360:           strLangCode = "fry"
2370:       Case "Yiddish"
2380:           strLangCode = "yid"
2390:       Case "Yoruba"
2400:           strLangCode = "yor"
2410:       Case Else
                'If no lang match the default code is English
2420:           strLangCode = "eng"
2430:   End Select

2440:   Return strLangCode

2450:   Exit Function
' If anything raises an error, the handler reports it and the function ends without reaching
' Return. Callers then get Nothing rather than the English code, so code that uses the result as a
' language code receives no value.
Err_Handler:
2460:   subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOCR.GetLangCodeFromName")
    End Function


    ''' <summary>
    ''' Reverse lookup of GetLangCodeFromName. It turns a stored or configured code back into the
    ''' name shown to the user. For example, "cat" yields "Catalan; Valencian" and "pus" yields
    ''' "Pushto; Pashto". Both of those names are accepted by GetLangCodeFromName, so each code
    ''' survives a round trip through the two functions. Codes are matched as whole strings,
    ''' including suffixes such as "_cyrl", "_old" or "_vert", each of which has its own case.
    ''' </summary>
    Public Function GetLangNameFromCode(strCode As String) As String
10:     On Error GoTo Err_Handler

20:     Dim strLangName As String = ""

30:     Select Case strCode
            ' "eng" is checked before the alphabetical run of other codes. Since every code
            ' appears in only one case, moving it would not change any result.
            Case "eng"
40:             strLangName = "English"
50:         Case "afr"
60:             strLangName = "Afrikaans"
70:         Case "sqi"
80:             strLangName = "Albanian"
90:         Case "amh"
100:            strLangName = "Amharic"
110:        Case "ara"
120:            strLangName = "Arabic"
130:        Case "hye"
140:            strLangName = "Armenian"
150:        Case "asm"
160:            strLangName = "Assamese"
170:        Case "aze"
180:            strLangName = "Azerbaijani"
190:        Case "aze_cyrl"
200:            strLangName = "Azerbaijani - Cyrilic"
210:        Case "eus"
220:            strLangName = "Basque"
230:        Case "bel"
240:            strLangName = "Belarusian"
250:        Case "ben"
260:            strLangName = "Bengali"
270:        Case "bos"
280:            strLangName = "Bosnian"
290:        Case "bre"
300:            strLangName = "Breton"
310:        Case "bul"
320:            strLangName = "Bulgarian"
330:        Case "mya"
340:            strLangName = "Burmese"
350:        Case "cat"
360:            strLangName = "Catalan; Valencian"
370:        Case "ceb"
380:            strLangName = "Cebuano"
390:        Case "khm"
400:            strLangName = "Central Khmer"
410:        Case "chr"
420:            strLangName = "Cherokee"
430:        Case "chi_sim"
440:            strLangName = "Chinese - Simplified"
450:        Case "chi_tra"
460:            strLangName = "Chinese - Traditional"
470:        Case "cos"
480:            strLangName = "Corsican"
490:        Case "hrv"
500:            strLangName = "Croatian"
510:        Case "ces"
520:            strLangName = "Czech"
530:        Case "dan"
540:            strLangName = "Danish"
550:        Case "nld"
560:            strLangName = "Dutch"
570:        Case "dzo"
580:            strLangName = "Dzongkha"
590:        Case "epo"
600:            strLangName = "Esperanto"
610:        Case "est"
620:            strLangName = "Estonian"
630:        Case "fao"
640:            strLangName = "Faroese"
650:        Case "fil"
660:            strLangName = "Filipino (old - Tagalog)"
670:        Case "fin"
680:            strLangName = "Finnish"
690:        Case "fra"
700:            strLangName = "French"
710:        Case "glg"
720:            strLangName = "Galician"
730:        Case "kat"
740:            strLangName = "Georgian"
750:        Case "kat_old"
760:            strLangName = "Georgian - Old"
770:        Case "deu"
780:            strLangName = "German"
790:        Case "frk"
800:            strLangName = "German - Fraktur"
810:        Case "ell"
820:            strLangName = "Greek, Modern (1453-)"
830:        Case "grc"
840:            strLangName = "Greek, Ancient (to 1453)"
850:        Case "guj"
860:            strLangName = "Gujarati"
870:        Case "hat"
880:            strLangName = "Haitian"
890:        Case "heb"
900:            strLangName = "Hebrew"
910:        Case "hin"
920:            strLangName = "Hindi"
930:        Case "hun"
940:            strLangName = "Hungarian"
950:        Case "isl"
960:            strLangName = "Icelandic"
970:        Case "ind"
980:            strLangName = "Indonesian"
990:        Case "iku"
1000:           strLangName = "Inuktitut"
1010:       Case "gle"
1020:           strLangName = "Irish"
1030:       Case "ita"
1040:           strLangName = "Italian"
1050:       Case "ita_old"
1060:           strLangName = "Italian - Old"
1070:       Case "jpn"
1080:           strLangName = "Japanese"
1090:       Case "jav"
1100:           strLangName = "Javanese"
1110:       Case "kan"
1120:           strLangName = "Kannada"
1130:       Case "kaz"
1140:           strLangName = "Kazakh"
1150:       Case "kir"
1160:           strLangName = "Kirghiz"
1170:       Case "kor"
1180:           strLangName = "Korean"
1190:       Case "kor_vert"
1200:           strLangName = "Korean (vertical)"
1210:       Case "kmr"
1220:           strLangName = "Kurmanji (Kurdish - Latin Script)"
1230:       Case "lao"
1240:           strLangName = "Lao"
1250:       Case "lat"
1260:           strLangName = "Latin"
1270:       Case "lav"
1280:           strLangName = "Latvian"
1290:       Case "lit"
1300:           strLangName = "Lithuanian"
1310:       Case "ltz"
1320:           strLangName = "Luxembourgish"
1330:       Case "mkd"
1340:           strLangName = "Macedonian"
1350:       Case "msa"
1360:           strLangName = "Malay"
1370:       Case "mal"
1380:           strLangName = "Malayalam"
1390:       Case "mlt"
1400:           strLangName = "Maltese"
1410:       Case "mri"
1420:           strLangName = "Maori"
1430:       Case "mar"
1440:           strLangName = "Marathi"
1450:       Case "enm"
1460:           strLangName = "English, Middle (1100-1500)"
1470:       Case "frm"
1480:           strLangName = "French, Middle (ca.1400-1600)"
1490:       Case "mon"
1500:           strLangName = "Mongolian"
1510:       Case "nep"
1520:           strLangName = "Nepali"
1530:       Case "nor"
1540:           strLangName = "Norwegian"
1550:       Case "oci"
1560:           strLangName = "Occitan (post 1500)"
1570:       Case "ori"
1580:           strLangName = "Oriya"
1590:       Case "pus"
1600:           strLangName = "Pushto; Pashto"
1610:       Case "fas"
1620:           strLangName = "Persian"
1630:       Case "pol"
1640:           strLangName = "Polish"
1650:       Case "por"
1660:           strLangName = "Portuguese"
1670:       Case "pan"
1680:           strLangName = "Punjabi"
1690:       Case "que"
1700:           strLangName = "Quechua"
1710:       Case "ron"
1720:           strLangName = "Romanian"
1730:       Case "rus"
1740:           strLangName = "Russian"
1750:       Case "san"
1760:           strLangName = "Sanskrit"
1770:       Case "gla"
1780:           strLangName = "Scottish Gaelic"
1790:       Case "srp"
1800:           strLangName = "Serbian"
1810:       Case "srp_latn"
1820:           strLangName = "Serbian - Latin"
1830:       Case "snd"
1840:           strLangName = "Sindhi"
1850:       Case "sin"
1860:           strLangName = "Sinhala"
1870:       Case "slk"
1880:           strLangName = "Slovak"
1890:       Case "slv"
1900:           strLangName = "Slovenian"
1910:       Case "spa"
1920:           strLangName = "Spanish"
1930:       Case "spa_old"
1940:           strLangName = "Spanish - Old"
1950:       Case "sun"
1960:           strLangName = "Sundanese"
1970:       Case "swa"
1980:           strLangName = "Swahili"
1990:       Case "swe"
2000:           strLangName = "Swedish"
2010:       Case "syr"
2020:           strLangName = "Syriac"
2030:       Case "tgk"
2040:           strLangName = "Tajik"
2050:       Case "tam"
2060:           strLangName = "Tamil"
2070:       Case "tat"
2080:           strLangName = "Tatar"
2090:       Case "tel"
2100:           strLangName = "Telugu"
2110:       Case "tha"
2120:           strLangName = "Thai"
2130:       Case "bod"
2140:           strLangName = "Tibetan"
2150:       Case "tir"
2160:           strLangName = "Tigrinya"
2170:       Case "ton"
2180:           strLangName = "Tonga"
2190:       Case "tur"
2200:           strLangName = "Turkish"
2210:       Case "uig"
2220:           strLangName = "Uighur"
2230:       Case "ukr"
2240:           strLangName = "Ukrainian"
2250:       Case "urd"
2260:           strLangName = "Urdu"
2270:       Case "uzb"
2280:           strLangName = "Uzbek"
2290:       Case "uzb_cyrl"
2300:           strLangName = "Uzbek - Cyrilic"
2310:       Case "vie"
2320:           strLangName = "Vietnamese"
2330:       Case "cym"
2340:           strLangName = "Welsh"
2350:       Case "fry"
2360:           strLangName = "Western Frisian"
2370:       Case "yid"
2380:           strLangName = "Yiddish"
2390:       Case "yor"
2400:           strLangName = "Yoruba"
            ' Any code not listed, including an empty string, is shown as English. This matches
            ' the "eng" default in GetLangCodeFromName, so an unrecognised value in either
            ' direction settles on English.
            Case Else
                ' Unlike the other assignments in this block, this line has no numeric label.
                strLangName = "English"
2410:   End Select

2420:   Return strLangName

2430:   Exit Function
' As in the other handlers, the error is reported with the function's tag and the last numeric
' label, and the function then returns Nothing, not "English". A caller that shows the result
' directly would display an empty value after a failure.
Err_Handler:
2440:   subGlobalErrorHandler(Err.Description, Err.Number, Erl(), "frmOCR.GetLangNameFromCode")
    End Function
End Module
