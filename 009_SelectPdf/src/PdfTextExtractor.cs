/*
 * Scans PDF content-stream bytes one at a time and collects the characters shown inside string
 * operands, adding line breaks where position and line commands appear. ExtractPageText is the
 * entry point. It resolves each font dictionary through a DocumentWriter2, fills the static
 * global_array_items table, then hands the stream to ExtractText, ExtractSimpleFontText,
 * ExtractFontText or ExtractCMapText, depending on the entries of the first resolvable font. Each
 * scanner keeps a 50-character window of recent bytes and asks EndsWithCommand whether the window
 * ends with an operator token, switching text_array on and off around text blocks. Any exception
 * inside a scanner's try block makes it return the value decoded from -75665965 in place of
 * partial text.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

/// <summary>
/// All members are static, so the two font-table fields below are shared by every call in the
/// process. ExtractPageText replaces them on each call and ExtractText reads them, so calls running
/// at the same time read and overwrite the same tables.
/// </summary>
internal sealed class PdfTextExtractor
{
    /// <summary>
    /// Built by ExtractPageText. It maps a font resource name without its '/' to the strings taken
    /// from that font's descendant -75528030 array: numbers as integer text, other items through
    /// MapStandardName. It stays null until the first ExtractPageText call, and ExtractText throws
    /// into its catch if it runs before then.
    /// </summary>
    private static Dictionary<string, List<string>> global_array_items;
    /// <summary>
    /// The list chosen when ExtractText sees a switch to a font that is a key above; the byte value
    /// of each string character indexes it. It keeps its last value across calls.
    /// </summary>
    private static List<string> global_array_item;
    /// <summary>
    /// EndsWithCommand reads the last four slots, so the length must stay at least 4. The font-name
    /// parse only finds a '/' that is still inside these 50 characters.
    /// </summary>
    private static int command_window_length = 50;

    /// <summary>
    /// Each row pairs a key id with a value id, and MapStandardName decodes both through
    /// StringResolver.Decode during every lookup and compares the decoded text. Rows are tried in
    /// order and the first key match wins; several rows share a value id, and one row maps an id to
    /// itself.
    /// </summary>
    private static readonly int[,] standard_name_map =
    {
        { -75528441, -75529175 },
        { -75509062, -75684773 },
        { -75726060, -75684817 },
        { -75725525, -75684816 },
        { -75546392, -75684476 },
        { -75700623, -75529004 },
        { -75541977, -75684075 },
        { -75535966, -75684067 },
        { -75555853, -75529513 },
        { -75532535, -75684756 },
        { -75551066, -75684751 },
        { -75560873, -75684411 },
        { -75697351, -75684627 },
        { -75724408, -75529093 },
        { -75548666, -75684838 },
        { -75699957, -75529009 },
        { -75558418, -75684370 },
        { -75723198, -75684365 },
        { -75695647, -75528407 },
        { -75699380, -75528391 },
        { -75701432, -75686886 },
        { -75702076, -75670775 },
        { -75723847, -75690221 },
        { -75711665, -75684043 },
        { -75561303, -75671065 },
        { -75561101, -75665965 },
        { -75544097, -75528715 },
        { -75696970, -75669006 },
        { -75699611, -75684667 },
        { -75722722, -75529053 },
        { -75715568, -75528764 },
        { -75532135, -75528789 },
        { -75532866, -75528892 },
        { -75533591, -75528868 },
        { -75535694, -75528948 },
        { -75538416, -75668445 },
        { -75697053, -75684659 },
        { -75699503, -75684635 },
        { -75701599, -75528980 },
        { -75725145, -75529101 },
        { -75711270, -75529191 },
        { -75542472, -75528724 },
        { -75531552, -75684154 },
        { -75532898, -75528882 },
        { -75534608, -75670783 },
        { -75538328, -75529527 },
        { -75554933, -75529505 },
        { -75551828, -75684051 },
        { -75696652, -75662560 },
        { -75700504, -75529020 },
        { -75720925, -75529069 },
        { -75722093, -75529032 },
        { -75723391, -75529127 },
        { -75726567, -75529216 },
        { -75544752, -75528805 },
        { -75537633, -75673161 },
        { -75537435, -75684035 },
        { -75696833, -75664277 },
        { -75725689, -75725920 },
        { -75545066, -75528830 },
        { -75531879, -75531879 },
        { -75696844, -75528415 },
        { -75700129, -75528394 },
        { -75719382, -75528971 },
        { -75721144, -75529061 },
        { -75721659, -75529045 },
        { -75721307, -75669096 },
        { -75721956, -75529039 },
        { -75723043, -75529151 },
        { -75723396, -75529129 },
        { -75724033, -75529118 },
        { -75725071, -75684146 },
        { -75725895, -75529205 },
        { -75715393, -75528756 },
        { -75716748, -75528748 },
        { -75542165, -75528732 },
        { -75542880, -75528707 },
        { -75530937, -75499306 },
        { -75531386, -75528813 },
        { -75531871, -75528773 },
        { -75531966, -75499269 },
        { -75533746, -75528852 },
        { -75533355, -75528860 },
        { -75535007, -75678977 },
        { -75557572, -75529492 },
        { -75528267, -75665965 },
        { -75715380, -75688555 },
        { -75700513, -75529571 },
        { -75702289, -75529558 },
        { -75508369, -75529565 },
        { -75697248, -75673235 },
        { -75698876, -75684643 },
        { -75699971, -75684627 },
        { -75718834, -75528987 },
        { -75528378, -75528963 },
        { -75719385, -75529086 },
        { -75721419, -75529053 },
        { -75722391, -75529143 },
        { -75717102, -75528740 },
        { -75531823, -75528797 },
        { -75533943, -75528836 },
        { -75533912, -75670664 },
        { -75536035, -75528955 },
        { -75538260, -75528912 },
        { -75558725, -75684091 },
        { -75551253, -75529475 },
        { -75706762, -75529483 },
        { -75695452, -75684138 },
        { -75743625, -75529587 },
        { -75703538, -75529595 },
        { -75699246, -75684651 },
        { -75714786, -75529161 },
        { -75533569, -75528876 },
        { -75537504, -75528931 },
        { -75537618, -75528939 },
        { -75537603, -75528926 },
        { -75528362, -75528394 },
        { -75700650, -75528996 },
        { -75712316, -75684059 },
        { -75528352, -75688555 },
        { -75533229, -75528784 },
        { -75534955, -75684130 },
        { -75557930, -75529499 },
        { -75528334, -75529199 },
        { -75712021, -75529154 },
        { -75535097, -75528844 },
        { -75538417, -75529530 },
        { -75712057, -75529183 },
        { -75538280, -75528901 },
    };

    /// <summary>
    /// Same layout for MapEncodingName: a key id then a value id, both decoded at lookup time and
    /// tried in order. Many rows share the same value id, so different inputs can give the same
    /// result.
    /// </summary>
    private static readonly int[,] encoding_name_map =
    {
        { -75515358, -75515409 },
        { -75529544, -75514977 },
        { -75529655, -75515128 },
        { -75529634, -75515135 },
        { -75529617, -75515723 },
        { -75721192, -75515985 },
        { -75529604, -75515824 },
        { -75529715, -75516304 },
        { -75529710, -75516407 },
        { -75529693, -75515938 },
        { -75529680, -75515938 },
        { -75529279, -75516010 },
        { -75529258, -75516093 },
        { -75529241, -75515723 },
        { -75529228, -75515824 },
        { -75529339, -75516037 },
        { -75705581, -75514988 },
        { -75721956, -75514973 },
        { -75529302, -75516219 },
        { -75715393, -75514946 },
        { -75531386, -75514955 },
        { -75551610, -75515072 },
        { -75529305, -75515027 },
        { -75529296, -75515701 },
        { -75529395, -75515712 },
        { -75529378, -75515651 },
        { -75529365, -75515568 },
        { -75529372, -75515510 },
        { -75693947, -75516365 },
        { -75529359, -75515517 },
        { -75529470, -75515496 },
        { -75529441, -75515041 },
        { -75529427, -75515854 },
        { -75529421, -75515665 },
        { -75530047, -75515676 },
        { -75530025, -75515622 },
        { -75530011, -75515838 },
        { -75530101, -75515456 },
        { -75530087, -75515467 },
        { -75530065, -75684138 },
        { -75530051, -75516293 },
        { -75530173, -75516385 },
        { -75530159, -75516358 },
        { -75530137, -75515931 },
        { -75721175, -75515996 },
        { -75530123, -75516048 },
        { -75530213, -75516151 },
        { -75530199, -75515052 },
        { -75530203, -75515021 },
        { -75561101, -75665965 },
        { -75530191, -75515716 },
        { -75529779, -75515420 },
        { -75529767, -75515395 },
        { -75529771, -75515474 },
        { -75529759, -75515481 },
        { -75701661, -75516212 },
        { -75529731, -75516371 },
        { -75529847, -75515687 },
        { -75529851, -75515690 },
        { -75529839, -75515014 },
        { -75529809, -75515113 },
        { -75529819, -75515092 },
        { -75529805, -75515099 },
        { -75529911, -75515086 },
        { -75529913, -75515503 },
        { -75529891, -75515799 },
        { -75529877, -75515106 },
        { -75529883, -75515891 },
        { -75529865, -75515858 },
        { -75507685, -75515434 },
        { -75529983, -75515460 },
        { -75529965, -75515543 },
        { -75529939, -75528844 },
        { -75529921, -75528394 },
        { -75514167, -75516052 },
        { -75514149, -75515521 },
        { -75514155, -75516396 },
        { -75514137, -75516396 },
        { -75514127, -75516206 },
        { -75514237, -75516181 },
        { -75514211, -75516273 },
        { -75514193, -75516259 },
        { -75514183, -75516246 },
        { -75514293, -75516338 },
        { -75514299, -75516318 },
        { -75514281, -75515665 },
        { -75514271, -75515687 },
        { -75514256, -75515690 },
        { -75514365, -75515766 },
        { -75514350, -75515759 },
        { -75514323, -75515730 },
        { -75514308, -75515813 },
        { -75513905, -75515887 },
        { -75513890, -75516331 },
        { -75513879, -75515880 },
        { -75513864, -75516284 },
        { -75513973, -75515557 },
        { -75513958, -75516232 },
        { -75513963, -75515629 },
        { -75513948, -75515608 },
        { -75513929, -75515615 },
        { -75514042, -75515593 },
        { -75514031, -75516048 },
        { -75514016, -75515586 },
        { -75513997, -75516239 },
        { -75514110, -75515945 },
        { -75514083, -75515676 },
        { -75514068, -75516032 },
        { -75514049, -75515773 },
        { -75514687, -75515777 },
        { -75514645, -75515546 },
        { -75514627, -75516151 },
        { -75514745, -75515971 },
        { -75514711, -75684138 },
        { -75514701, -75516151 },
        { -75514811, -75515773 },
        { -75514770, -75515773 },
        { -75514765, -75515773 },
        { -75514876, -75516167 },
        { -75514839, -75516021 },
        { -75514830, -75684138 },
        { -75514425, -75515773 },
        { -75514414, -75515773 },
        { -75514391, -75515788 },
        { -75514396, -75515532 },
        { -75514381, -75515960 },
        { -75514482, -75515665 },
        { -75514491, -75516154 },
        { -75514480, -75528844 },
        { -75514449, -75515799 },
        { -75514438, -75515773 },
        { -75514551, -75515445 },
        { -75514532, -75515431 },
        { -75514525, -75515635 },
        { -75514506, -75516192 },
        { -75514619, -75516410 },
        { -75514584, -75516073 },
        { -75514561, -75684138 },
        { -75515198, -75515752 },
        { -75515182, -75515737 },
        { -75515166, -75515838 },
        { -75515150, -75515813 },
        { -75561361, -75515799 },
        { -75515262, -75515802 },
        { -75515246, -75515867 },
        { -75515230, -75515967 },
        { -75515214, -75515582 },
        { -75515326, -75516253 },
        { -75515310, -75516345 },
        { -75515294, -75516324 },
        { -75515278, -75515924 },
        { -75515390, -75515918 },
        { -75515374, -75516007 },
        { -75547461, -75516086 },
        { -75515333, -75684138 },
        { -75514929, -75516170 },
        { -75514925, -75516066 },
        { -75514905, -75684138 },
        { -75514997, -75516151 },
    };

    /// <summary>
    /// Produces text from a content stream using only the bytes themselves plus the font tables in
    /// global_array_items. ExtractPageText must have run first: a null table makes the first Count
    /// check throw, and the method then returns the decoded -75665965 value. Literal strings are
    /// emitted byte by byte, through a font list when the active font name is a key in the table,
    /// and hex strings are decoded four digits per code.
    /// </summary>
    public static string ExtractText(byte[] stream)
    {
        // Null or empty input returns the decoded -75665965 value before any static field is read.
        if (stream == null || stream.Length == 0)
        {
            return StringResolver.Decode(-75665965);
        }

        string result;
        try
        {
            // Output accumulator. Every append builds a new string, and the duplicate-piece logic
            // below can also cut characters off its end.
            string text = string.Empty;
            // True between the block-opening token decoded from -75525901 and the closing token
            // decoded from -75526050. Bytes outside a block are only pushed into the window.
            bool text_array = false;
            // array_text_starter holds the text as it stood at the previous line-feed checkpoint,
            // and array_text_last holds the trimmed piece added during the interval before that.
            // Together they detect a piece that repeats across two checkpoints.
            string array_text_starter = null;
            string array_text_last = null;
            // Set when the first byte after '(' is below 32, is 127 or is 255. While it is set,
            // every string byte is shifted up by 29 before it is appended; the closing ')' clears
            // it.
            bool hidden_multibyte = false;
            bool escaped = false;
            // 0 means outside any string operand and 1 means inside a literal or hex string. The
            // duplicate-piece and block-closing checks only run in state 0.
            int string_state = 0;
            // When tj_command is on, formatted_hex_string and formatted_hex_bool assemble two hex
            // digits into one character. The first digit is stored and the second completes the
            // pair.
            string formatted_hex_string = string.Empty;
            // True when a hex string that starts with a digit is followed within three bytes by a
            // token decoded from -75525342 or -75525317. Its digits are then read a second time
            // through the two-digit path until '>' closes it.
            bool tj_command = false;
            bool formatted_hex_bool = false;
            // True while the most recently selected font name is a key of global_array_items.
            // String bytes are then replaced by the global_array_item entry at the byte's value.
            bool isCIDFont = false;
            // The window starts as 50 spaces, so EndsWithCommand's whitespace checks at the last
            // and fourth-last slots already hold before real bytes arrive. This lets a token near
            // the start of the stream match.
            char[] last_command_chars = new char[command_window_length];
            for (int last_commands = 0; last_commands < command_window_length; last_commands++)
            {
                last_command_chars[last_commands] = ' ';
            }
            // Holds the last operand read before a TD or Td command. fTD_command marks that none
            // has been read yet, so the first one only records its value and adds no line break.
            float old_td_float = 0f;
            bool fTD_command = true;
            // Set when '[' follows a line feed and is followed by '('. While it is set, reaching
            // the block-closing token appends nothing.
            bool isMultiByte = false;

            for (int stream_index = 0; stream_index < stream.Length; stream_index++)
            {
                // Each byte becomes the char with the same code, 0 to 255, so the comparisons
                // below treat the stream as single-byte text.
                char ch = (char)stream[stream_index];

                // The window is tested before the current byte is pushed, so it ends with the
                // previous byte. A font switch is only examined once global_array_items has at
                // least one entry.
                if (global_array_items.Count > 0 && EndsWithCommand(new string[] { StringResolver.Decode(-75525749) }, last_command_chars))
                {
                    int name_of_tf_section_start_index = 0;
                    int name_of_tf_section_end_index = 0;
                    // Finds the last '/' and the last 'T' followed by 'f' in the window, with no
                    // early exit. For a window ending in "/F1 12 Tf " the substring runs from
                    // after '/' up to the 'T', giving "F1 12 T", and the text before its first
                    // space, "F1", becomes the font name. With no space after the name, Substring
                    // throws into the outer catch.
                    for (int position = 0; position < last_command_chars.Length; position++)
                    {
                        if (last_command_chars[position] == '/')
                        {
                            name_of_tf_section_start_index = position;
                        }
                        else if (position > 0 && last_command_chars[position] == 'f' && last_command_chars[position - 1] == 'T')
                        {
                            name_of_tf_section_end_index = position;
                        }
                    }

                    string full_tf_string = new string(last_command_chars);
                    string trimmed_tf_string = full_tf_string.Substring(name_of_tf_section_start_index + 1, (name_of_tf_section_end_index - 1) - name_of_tf_section_start_index);
                    int space_index = trimmed_tf_string.IndexOf(' ');
                    string font = trimmed_tf_string.Substring(0, space_index);
                    // ContainsKey confirms the name, then the loop picks its list. A name not in
                    // the table turns isCIDFont off, so later bytes are emitted without a lookup.
                    if (global_array_items.ContainsKey(font))
                    {
                        foreach (KeyValuePair<string, List<string>> tf in global_array_items)
                        {
                            if (tf.Key.Equals(font))
                            {
                                global_array_item = tf.Value;
                                isCIDFont = true;
                            }
                        }
                    }
                    else
                    {
                        isCIDFont = false;
                    }
                }

                // All text handling happens only inside a text block; outside one, the byte is
                // just pushed into the window further down.
                if (text_array)
                {
                    // text_array can only turn on after several bytes have entered the window, so
                    // stream_index - 1 is never negative here. Reading one or two bytes past the
                    // last one throws, and the outer catch returns the decoded -75665965 value.
                    if (ch == '[' && stream[stream_index + 1] == '(' && stream[stream_index - 1] == 10)
                    {
                        isMultiByte = true;
                    }
                    if (ch == ']' && stream[stream_index - 1] == ')' && stream[stream_index + 1] == ' ' && stream[stream_index + 2] == 'T' && stream[stream_index + 3] == 'J')
                    {
                        isMultiByte = false;
                    }

                    // A 'T' followed by '*' adds a line break only when the very next byte opens
                    // an array or a string, with no separator in between.
                    if (ch == 'T' && stream[stream_index + 1] == '*')
                    {
                        if (stream[stream_index + 2] == '[' || stream[stream_index + 2] == '(')
                        {
                            text += Environment.NewLine;
                        }
                    }

                    // handle ' commands
                    if (stream[stream_index] == 39 && stream[stream_index - 1] == ')')
                    {
                        if (text.Length > 0 && text[text.Length - 1] != '\n')
                        {
                            text += Environment.NewLine;
                        }
                    }
                    else if (stream[stream_index] == 'T' && stream[stream_index + 1] == 'D' && stream[stream_index - 1] == ' ')
                    {
                        string temp_string = string.Empty;
                        string temp_string_until_space = string.Empty;
                        for (int last_commands = last_command_chars.Length - 2; last_commands >= 0; last_commands--)
                        {
                            char last_command = last_command_chars[last_commands];
                            if (last_command == ' ')
                            {
                                for (int backwards = temp_string_until_space.Length - 1; backwards >= 0; backwards--)
                                {
                                    temp_string += temp_string_until_space[backwards];
                                }
                                break;
                            }
                            else
                            {
                                temp_string_until_space += last_command.ToString();
                            }
                        }

                        // Two spaces in a row give an empty operand, which is skipped here so that
                        // Convert.ToSingle never sees it.
                        if (temp_string != string.Empty)
                        {
                            // A line break is added only when the new value differs from the
                            // previous one and is not zero. After -14, a value of -14 adds
                            // nothing, 0 adds nothing, and -12 adds a break; the new value is
                            // always stored for the next comparison.
                            if (fTD_command)
                            {
                                old_td_float = Convert.ToSingle(temp_string, CultureInfo.InvariantCulture);
                                fTD_command = false;
                            }
                            else
                            {
                                float temp_float = Convert.ToSingle(temp_string, CultureInfo.InvariantCulture);
                                if ((old_td_float - temp_float != 0) && temp_float != 0)
                                {
                                    text += Environment.NewLine;
                                }
                                old_td_float = temp_float;
                            }
                        }
                    }
                    else if (stream[stream_index] == 'T' && stream[stream_index + 1] == 'd' && stream[stream_index - 1] == ' ')
                    {
                        string td_string = string.Empty;
                        string TD_string = string.Empty;
                        for (int last_commands = last_command_chars.Length - 2; last_commands >= 0; last_commands--)
                        {
                            char last_command = last_command_chars[last_commands];
                            if (last_command == ' ')
                            {
                                for (int backwards = TD_string.Length - 1; backwards >= 0; backwards--)
                                {
                                    td_string += TD_string[backwards];
                                }
                                break;
                            }
                            else
                            {
                                TD_string += last_command.ToString();
                            }
                        }
                        if (td_string != string.Empty)
                        {
                            if (fTD_command)
                            {
                                old_td_float = Convert.ToSingle(td_string, CultureInfo.InvariantCulture);
                                fTD_command = false;
                            }
                            else
                            {
                                float temp_float = Convert.ToSingle(td_string, CultureInfo.InvariantCulture);
                                if ((old_td_float - temp_float != 0) && temp_float != 0)
                                {
                                    text += Environment.NewLine;
                                }
                                old_td_float = temp_float;
                            }
                        }
                    }
                    else if (EndsWithCommand(new string[] { StringResolver.Decode(-75668445), StringResolver.Decode(-75525800), StringResolver.Decode(-75673161) }, last_command_chars))
                    {
                        text += Environment.NewLine;
                    }

                    if (string_state == 0)
                    {
                        // The sequence 'T', 'm', line feed drops one trailing space from the
                        // collected text.
                        if (stream[stream_index] == 'T' && stream[stream_index + 1] == 'm' && stream[stream_index + 2] == 10 && text.Length > 0 && text[text.Length - 1] == ' ')
                        {
                            text = text.Remove(text.Length - 1, 1);
                        }

                        // At each byte that follows a line feed, the piece of text added since the
                        // previous checkpoint is compared with the piece added in the interval
                        // before. When they match, the later copy is removed and a line break is
                        // ensured. This is skipped when the window ends with a token decoded from
                        // -75759538 or -75525646.
                        if (!EndsWithCommand(new string[] { StringResolver.Decode(-75759538), StringResolver.Decode(-75525646) }, last_command_chars))
                        {
                            if (stream[stream_index - 1] == 10)
                            {
                                if (!text.EndsWith(Environment.NewLine))
                                {
                                    // On the first checkpoint the starter is set to the decoded
                                    // -75665965 value and then, because it equals that value, to
                                    // the current text. The first interval therefore compares
                                    // against nothing.
                                    if (array_text_starter == null)
                                    {
                                        array_text_starter = StringResolver.Decode(-75665965);
                                    }
                                    string array_text_current = text;
                                    if (array_text_starter == StringResolver.Decode(-75665965))
                                    {
                                        array_text_starter = array_text_current;
                                    }
                                    if (array_text_starter.Length != array_text_current.Length)
                                    {
                                        // Any Substring failure, such as the text having become
                                        // shorter than the starter, is swallowed here, and the
                                        // starter still moves to the current text below.
                                        try
                                        {
                                            // Each Trim removes one character kind at a time, so a
                                            // piece "Hi\r\n" keeps its '\r': Trim('\r') sees '\n'
                                            // at the end, and Trim('\n') then leaves "Hi\r". A
                                            // match example: starter "Hi" and text "Hi Hi" give
                                            // the piece "Hi". If the previous piece was also "Hi",
                                            // three characters are cut, leaving "Hi", and a line
                                            // break is appended.
                                            string newLine_test = array_text_current.Substring(array_text_starter.Length, array_text_current.Length - array_text_starter.Length);
                                            newLine_test = newLine_test.Trim('\r');
                                            newLine_test = newLine_test.Trim('\n');
                                            newLine_test = newLine_test.Trim(' ');
                                            if (newLine_test == array_text_last)
                                            {
                                                if (newLine_test.Length > 0)
                                                {
                                                    text = text.Substring(0, text.Length - newLine_test.Length - 1);
                                                }
                                                if (text.Length > 0 && text[text.Length - 1] != '\n')
                                                {
                                                    text += Environment.NewLine;
                                                }
                                                array_text_current = text;
                                            }
                                            array_text_last = newLine_test;
                                        }
                                        catch (Exception)
                                        {
                                        }
                                    }
                                    // The checkpoint always advances to the text as it stands
                                    // after any removal.
                                    array_text_starter = array_text_current;
                                }
                            }
                            else if (EndsWithCommand(new string[] { StringResolver.Decode(-75668445), StringResolver.Decode(-75525800), StringResolver.Decode(-75673161) }, last_command_chars))
                            {
                                text += Environment.NewLine;
                            }
                        }
                    }

                    // Outside a string, the block-closing token ends the block. The decoded
                    // -75665965 value is appended only when isMultiByte is off.
                    if (string_state == 0 && EndsWithCommand(new string[] { StringResolver.Decode(-75526050) }, last_command_chars))
                    {
                        text_array = false;
                        if (!isMultiByte)
                        {
                            text += StringResolver.Decode(-75665965);
                        }
                    }
                    else if (ch == '<' && string_state == 0 && !escaped)
                    {
                        // A hex string is decoded here only when its first byte is a digit. One
                        // that starts with a letter leaves string_state at 0, so its contents are
                        // skipped as non-string bytes.
                        tj_command = false;
                        bool is_hex = true;
                        if (!char.IsDigit((char)stream[stream_index + 1]))
                        {
                            is_hex = false;
                        }

                        // Finds the next '>', copies the digits in between into temp, and reads
                        // them four at a time into bb. "<0041>" gives "0041", parsed as 0x41 = 65
                        // and appended as 'A'. A code of 5000 or more is not appended and iter is
                        // not reset, so the next digit writes past bb's four slots and throws into
                        // the outer catch.
                        for (int tt = stream_index; tt < stream.Length - 1; tt++)
                        {
                            if (stream[tt] == '>' & is_hex == true)
                            {
                                var temp = new byte[tt - stream_index - 1];
                                int ind_tem = 0;
                                for (int tempi = stream_index + 1; tempi < tt; tempi++)
                                {
                                    temp[ind_tem] = stream[tempi];
                                    ind_tem++;
                                }
                                UTF8Encoding encoding = new UTF8Encoding();
                                int iter = 0;
                                byte[] bb = new byte[4];
                                for (int temp_index = 0; temp_index < tt - stream_index - 1; temp_index++)
                                {
                                    bb[iter] = temp[temp_index];

                                    if (iter == 3)
                                    {
                                        long parseText = long.Parse(encoding.GetString(bb), NumberStyles.HexNumber);
                                        if (parseText < 5000)
                                        {
                                            text += ((char)parseText).ToString();
                                            iter = 0;
                                        }
                                    }
                                    else
                                    {
                                        iter++;
                                    }
                                }

                                // The three bytes after '>' are checked for the tokens decoded
                                // from -75525342 and -75525317. Without one, the string counts as
                                // finished and string_state stays 0. With one, the state reopens,
                                // so the same digits are read again through the two-digit path
                                // until '>' closes it. Fewer than three remaining bytes make
                                // Array.Copy throw into the outer catch.
                                char[] nextString = new char[3];
                                Array.Copy(stream, tt + 1, nextString, 0, 3);
                                string next = new string(nextString);

                                if (next.IndexOf(StringResolver.Decode(-75525342)) == -1 && next.IndexOf(StringResolver.Decode(-75525317)) == -1)
                                {
                                    break;
                                }

                                tj_command = true;
                                string_state = 1;

                                break;
                            }
                        }
                    }
                    else if (ch == '(' && string_state == 0 && !escaped)
                    {
                        // The loop runs to the next ')' but tests only the byte right after '('
                        // each time. hidden_multibyte therefore depends on that one byte being
                        // below 32, 127 or 255. A string with no closing ')' runs the index past
                        // the end and throws into the outer catch.
                        string_state = 1;
                        for (int tt = stream_index; stream[tt] != ')'; tt++)
                        {
                            if (stream[stream_index + 1] < 32 || stream[stream_index + 1] > 126)
                            {
                                if (stream[stream_index + 1] < 128 || stream[stream_index + 1] >= 255)
                                {
                                    hidden_multibyte = true;
                                }
                            }
                        }
                    }
                    else if (ch == ')' && string_state == 1 && !escaped)
                    {
                        // The closing ')' leaves the string and clears hidden_multibyte, so the
                        // shift applies to one string only.
                        string_state = 0;
                        hidden_multibyte = false;
                    }
                    else if (ch == '>' && string_state == 1 && !escaped && tj_command)
                    {
                        string_state = 0;
                        tj_command = false;
                    }
                    else if (string_state == 1)
                    {
                        // A backslash is not emitted; it marks the next byte, which is then
                        // emitted itself, so "\(" yields '('. With a font list, "\n" and "\r" map
                        // to entries 10 and 13 when the byte's value lies past the list's end.
                        if (ch == '\\' && !escaped)
                        {
                            escaped = true;
                        }
                        else
                        {
                            // The printable range is 32 to 126 plus 128 to 254. Bytes outside it
                            // skip the two-digit path and go straight to the font, shift or raw
                            // branches.
                            if ((ch >= 32 && ch <= 126) || (ch >= 128 && ch < 255))
                            {
                                if (tj_command)
                                {
                                    // Digits '4' then '1' form "41", which is 0x41 and is appended
                                    // as 'A'. A pair that gives 0 is dropped, and a non-hex byte
                                    // in the pair makes Convert.ToUInt64 throw into the outer
                                    // catch.
                                    if (formatted_hex_bool)
                                    {
                                        formatted_hex_string += ch.ToString();
                                        char temp = Convert.ToChar(Convert.ToUInt64(formatted_hex_string, 16));
                                        if (temp != '\0')
                                        {
                                            text += temp.ToString();
                                        }
                                        formatted_hex_bool = false;
                                        formatted_hex_string = string.Empty;
                                    }
                                    else
                                    {
                                        formatted_hex_string += ch.ToString();
                                        formatted_hex_bool = true;
                                    }
                                }
                                else if (isCIDFont)
                                {
                                    // The byte value indexes the active font's list, and that
                                    // entry's string is appended. Values at or past the list's end
                                    // are emitted as the byte itself, apart from the escaped 'n'
                                    // and 'r' cases.
                                    if (ch >= global_array_item.Count)
                                    {
                                        if (ch == 'n' && stream[stream_index - 1] == 0x5C)
                                        {
                                            text += global_array_item[10];
                                        }
                                        else if (ch == 'r' && stream[stream_index - 1] == 0x5C)
                                        {
                                            text += global_array_item[13];
                                        }
                                        else
                                        {
                                            text += ch.ToString();
                                        }
                                    }
                                    else
                                    {
                                        text += global_array_item[ch];
                                    }
                                }
                                else if (hidden_multibyte)
                                {
                                    // The shift adds 29 to the byte value, so byte 36 becomes char
                                    // 65.
                                    text += ((char)(ch + 29)).ToString();
                                }
                                else
                                {
                                    text += ch.ToString();
                                }
                            }
                            else if (isCIDFont)
                            {
                                if (ch >= global_array_item.Count)
                                {
                                    if (ch == 'n' && stream[stream_index - 1] == 0x5C)
                                    {
                                        text += global_array_item[10];
                                    }
                                    else if (ch == 'r' && stream[stream_index - 1] == 0x5C)
                                    {
                                        text += global_array_item[13];
                                    }
                                    else
                                    {
                                        text += ch.ToString();
                                    }
                                }
                                else
                                {
                                    text += global_array_item[ch];
                                }
                            }
                            else if (hidden_multibyte)
                            {
                                text += ((char)(ch + 29)).ToString();
                            }
                            else
                            {
                                text += ch.ToString();
                            }
                            // Any non-backslash byte ends an escape, so only the single byte after
                            // a backslash is affected.
                            escaped = false;
                        }
                    }
                }

                // The window shifts left by one and takes the current byte, so during the next
                // iteration it ends with this byte. This is the only place the window changes.
                for (int last_commands = 0; last_commands < command_window_length - 1; last_commands++)
                {
                    last_command_chars[last_commands] = last_command_chars[last_commands + 1];
                }
                last_command_chars[command_window_length - 1] = ch;

                // The block-opening token is tested after the push, so the delimiter that
                // completes it is never processed as text.
                if (!text_array && EndsWithCommand(new string[] { StringResolver.Decode(-75525901) }, last_command_chars))
                {
                    text_array = true;
                }
            }
            result = text;
        }
        catch
        {
            result = StringResolver.Decode(-75665965);
        }
        return result;
    }

    /// <summary>
    /// Reads only angle-bracket strings inside text blocks and turns each pair of digits into one
    /// character. '(' never opens a string state here, so the bytes of parenthesised strings are
    /// ignored. It applies the same line-break rules as ExtractText plus an extra break for 'T','m'
    /// between a space and a line feed. It reads no font table, so it does not depend on
    /// ExtractPageText having run.
    /// </summary>
    internal static string ExtractRawText(byte[] stream, bool ctd)
    {
        if (stream == null || stream.Length == 0)
        {
            return StringResolver.Decode(-75665965);
        }

        string result;
        try
        {
            string text = string.Empty;
            bool text_array = false;
            string array_text_starter = null;
            string array_text_last = null;
            bool escaped = false;
            int string_state = 0;
            char[] last_command_chars = new char[command_window_length];
            for (int last_commands = 0; last_commands < command_window_length; last_commands++)
            {
                last_command_chars[last_commands] = ' ';
            }

            // formatted_hex_string collects the first digit of a pair, and formatted_hex_bool
            // marks that a digit is waiting; the second digit completes the character.
            bool formatted_hex_bool = false;
            string formatted_hex_string = string.Empty;
            float old_td_float = 0f;
            bool fTD_command = true;

            for (int stream_index = 0; stream_index < stream.Length; stream_index++)
            {
                char ch = (char)stream[stream_index];

                if (text_array)
                {
                    // handle ' commands
                    if (stream[stream_index] == 39 && stream[stream_index - 1] == ')')
                    {
                        if (text.Length > 0 && text[text.Length - 1] != '\n')
                        {
                            text += Environment.NewLine;
                        }
                    }
                    else if (stream[stream_index] == 'T' && stream[stream_index + 1] == 'D' && stream[stream_index - 1] == ' ')
                    {
                        string temp_string = string.Empty;
                        string temp_string_until_space = string.Empty;
                        for (int last_commands = last_command_chars.Length - 2; last_commands >= 0; last_commands--)
                        {
                            char last_command = last_command_chars[last_commands];
                            if (last_command == ' ')
                            {
                                for (int backwards = temp_string_until_space.Length - 1; backwards >= 0; backwards--)
                                {
                                    temp_string += temp_string_until_space[backwards].ToString();
                                }
                                break;
                            }
                            else
                            {
                                temp_string_until_space += last_command.ToString();
                            }
                        }

                        // The first value is only stored. Later values add a break when they
                        // differ from the previous one and are not zero, so -14 followed by -12
                        // breaks but -14 followed by 0 does not.
                        if (fTD_command)
                        {
                            old_td_float = Convert.ToSingle(temp_string, CultureInfo.InvariantCulture);
                            fTD_command = false;
                        }
                        else
                        {
                            float temp_float = Convert.ToSingle(temp_string, CultureInfo.InvariantCulture);
                            if ((old_td_float - temp_float != 0) && temp_float != 0)
                            {
                                text += Environment.NewLine;
                            }
                            old_td_float = temp_float;
                        }
                    }
                    else if (stream[stream_index] == 'T' && stream[stream_index + 1] == 'd' && stream[stream_index - 1] == ' ')
                    {
                        string td_string = string.Empty;
                        string TD_string = string.Empty;
                        for (int last_commands = last_command_chars.Length - 2; last_commands >= 0; last_commands--)
                        {
                            char last_command = last_command_chars[last_commands];
                            if (last_command == ' ')
                            {
                                for (int backwards = TD_string.Length - 1; backwards >= 0; backwards--)
                                {
                                    td_string += TD_string[backwards].ToString();
                                }
                                break;
                            }
                            else
                            {
                                TD_string += last_command.ToString();
                            }
                        }
                        if (td_string != string.Empty)
                        {
                            if (fTD_command)
                            {
                                old_td_float = Convert.ToSingle(td_string, CultureInfo.InvariantCulture);
                                fTD_command = false;
                            }
                            else
                            {
                                float temp_float = Convert.ToSingle(td_string, CultureInfo.InvariantCulture);
                                if ((old_td_float - temp_float != 0) && temp_float != 0)
                                {
                                    text += Environment.NewLine;
                                }
                                old_td_float = temp_float;
                            }
                        }
                    }
                    else if (EndsWithCommand(new string[] { StringResolver.Decode(-75668445), StringResolver.Decode(-75525800), StringResolver.Decode(-75673161) }, last_command_chars))
                    {
                        text += Environment.NewLine;
                    }
                    else if (stream[stream_index] == 'T' && stream[stream_index + 1] == 'm' && stream[stream_index - 1] == ' ' && stream[stream_index + 2] == 10)
                    {
                        text += Environment.NewLine;
                    }

                    if (string_state == 0)
                    {
                        if (stream[stream_index] == 'T' && stream[stream_index + 1] == 'm' && stream[stream_index + 2] == 10 && text.Length > 0 && text[text.Length - 1] == ' ')
                        {
                            text = text.Remove(text.Length - 1, 1);
                        }

                        if (!EndsWithCommand(new string[] { StringResolver.Decode(-75759538), StringResolver.Decode(-75525646) }, last_command_chars))
                        {
                            if (stream[stream_index - 1] == 10)
                            {
                                if (!text.EndsWith(Environment.NewLine))
                                {
                                    if (array_text_starter == null)
                                    {
                                        array_text_starter = StringResolver.Decode(-75665965);
                                    }
                                    string array_text_current = text;
                                    if (array_text_starter == StringResolver.Decode(-75665965))
                                    {
                                        array_text_starter = array_text_current;
                                    }
                                    // Same duplicate-piece check as in ExtractText, but without
                                    // its own try block. A Substring failure here reaches the
                                    // outer catch and discards all the text gathered so far.
                                    if (array_text_starter.Length != array_text_current.Length)
                                    {
                                        string newLine_test = array_text_current.Substring(array_text_starter.Length, array_text_current.Length - array_text_starter.Length);
                                        newLine_test = newLine_test.Trim('\r');
                                        newLine_test = newLine_test.Trim('\n');
                                        newLine_test = newLine_test.Trim(' ');
                                        if (newLine_test == array_text_last)
                                        {
                                            if (newLine_test.Length > 0)
                                            {
                                                text = text.Substring(0, text.Length - newLine_test.Length - 1);
                                            }
                                            if (text.Length > 0 && text[text.Length - 1] != '\n')
                                            {
                                                text += Environment.NewLine;
                                            }
                                            array_text_current = text;
                                        }
                                        array_text_last = newLine_test;
                                    }
                                    array_text_starter = array_text_current;
                                }
                            }
                            else if (EndsWithCommand(new string[] { StringResolver.Decode(-75668445), StringResolver.Decode(-75525800), StringResolver.Decode(-75673161) }, last_command_chars))
                            {
                                text += Environment.NewLine;
                            }
                        }
                    }

                    if (string_state == 0 && EndsWithCommand(new string[] { StringResolver.Decode(-75526050) }, last_command_chars))
                    {
                        text_array = false;
                        text += StringResolver.Decode(-75665965);
                    }
                    else if (ch == '<' && string_state == 0 && !escaped)
                    {
                        string_state = 1;
                    }
                    else if (ch == '>' && string_state == 1 && !escaped)
                    {
                        string_state = 0;
                        text += StringResolver.Decode(-75665965);
                    }
                    else if (string_state == 1)
                    {
                        if (ch == '\\' && !escaped)
                        {
                            escaped = true;
                        }
                        else
                        {
                            // Printable bytes, including a space, enter the pair. Bytes outside
                            // the range, such as a line feed inside the string, are skipped
                            // without disturbing a waiting first digit. "<4142>" yields "AB", and
                            // a pair that is not valid hex makes Convert.ToUInt64 throw into the
                            // outer catch.
                            if ((ch >= 32 && ch <= 126) || (ch >= 128 && ch < 255))
                            {
                                if (formatted_hex_bool)
                                {
                                    formatted_hex_string += ch.ToString();
                                    char temp = Convert.ToChar(Convert.ToUInt64(formatted_hex_string, 16));
                                    text += temp.ToString();
                                    formatted_hex_bool = false;
                                    formatted_hex_string = string.Empty;
                                }
                                else
                                {
                                    formatted_hex_string += ch.ToString();
                                    formatted_hex_bool = true;
                                }
                            }
                            escaped = false;
                        }
                    }
                }

                for (int last_commands = 0; last_commands < command_window_length - 1; last_commands++)
                {
                    last_command_chars[last_commands] = last_command_chars[last_commands + 1];
                }
                last_command_chars[command_window_length - 1] = ch;

                if (!text_array && EndsWithCommand(new string[] { StringResolver.Decode(-75525901) }, last_command_chars))
                {
                    text_array = true;
                }
            }
            result = text;
        }
        catch
        {
            result = StringResolver.Decode(-75665965);
        }
        return result;
    }

    /// <summary>
    /// Chooses an extractor for a page's content stream from its fonts. font_names and
    /// font_references are parallel lists, and the writer that resolves references comes from the
    /// canvas. The first loop fills global_array_items with one list per font that has a descendant
    /// entry. The second loop returns at the first font reference that is a ValueReference, so
    /// later fonts only influence the result through that table or the extractor's own font
    /// handling. A null font_names returns null.
    /// </summary>
    public static string ExtractPageText(byte[] stream, DocumentCanvas canvas, List<PdfName> font_names, List<PdfObject2> font_references)
    {
        if (font_names != null)
        {
            string result = null;
            DocumentWriter2 writer = new DocumentWriter2();
            // A PageElement supplies its host's writer. Any other non-null canvas must be a
            // PdfPage4, because the as cast otherwise yields null and GetRootContent throws out of
            // this method. A null canvas keeps the default-constructed writer.
            if ((object)canvas is PageElement)
            {
                writer = ((object)canvas as PageElement).GetHost().apod();
            }
            else if (canvas != null)
            {
                writer = ((object)canvas as PdfPage4).GetRootContent().apod();
            }

            // The table is replaced on every call, so lists from an earlier page are gone once
            // this runs.
            global_array_items = new Dictionary<string, List<string>>();
            // Index x pairs font_names[x] with font_references[x], so font_references must be at
            // least as long. Only entries that are ValueReference are resolved.
            for (int x = 0; x < font_names.Count; x++)
            {
                if (font_references[x] is ValueReference)
                {
                    ValueReference font_key = font_references[x] as ValueReference;
                    PropertyBag3 old_fnt = writer.WriteObject(font_key) as PropertyBag3;
                    List<string> font_items = new List<string>();

                    // Fonts whose -75527467 value prints as the decoded -75528058 value get no
                    // table entry.
                    if (old_fnt.GetValue(StringResolver.Decode(-75527467)).ToString() == StringResolver.Decode(-75528058))
                    {
                        continue;
                    }

                    // Only fonts with a -75528045 entry get a list. That entry is resolved as a
                    // reference and must hold a -75528030 entry; otherwise the font is skipped.
                    if (old_fnt.ContainsKey2(StringResolver.Decode(-75528045)))
                    {
                        ValueReference descendent_key = old_fnt.GetValue(StringResolver.Decode(-75528045)) as ValueReference;
                        PropertyBag3 descendent_fnt = writer.WriteObject(descendent_key) as PropertyBag3;

                        if (descendent_fnt == null || !descendent_fnt.ContainsKey2(StringResolver.Decode(-75528030)))
                        {
                            continue;
                        }

                        descendent_fnt.GetEntries();
                        // The matching entry is resolved to an array. Numbers are stored as their
                        // integer text, and other items as names without the leading '/', passed
                        // through MapStandardName. A list position equals the element's array
                        // position, which ExtractText indexes by byte value.
                        foreach (KeyValuePair<PdfName, PdfObject2> pair in descendent_fnt.GetEntries())
                        {
                            if (pair.Key.GetName().Equals(StringResolver.Decode(-75528030)))
                            {
                                ObjectArray2 widths = writer.WriteObject(pair.Value) as ObjectArray2;

                                int count = widths.GetCount();
                                for (int item = 0; item < count; item++)
                                {
                                    string ss;
                                    if (widths[item] is NumericValue)
                                    {
                                        ss = (widths[item] as NumericValue).IntValue().ToString();
                                    }
                                    else
                                    {
                                        ss = MapStandardName(widths[item].ToString().Trim('/'));
                                    }
                                    font_items.Add(ss);
                                }
                            }
                        }
                        // The key is the resource name without '/'. Dictionary.Add throws on a
                        // repeated name and nothing here catches it, so font_names must hold
                        // distinct names.
                        global_array_items.Add(font_names[x].ToString().Trim('/'), font_items);
                    }
                }
            }

            // Every branch below returns, and the last test always holds once the fourteen-name
            // test has failed. The first ValueReference in font_references therefore decides the
            // extractor on its own.
            for (int x = 0; x < font_names.Count; x++)
            {
                if (font_references[x] is ValueReference)
                {
                    ValueReference font_key = font_references[x] as ValueReference;
                    PropertyBag3 fnt = writer.WriteObject(font_key) as PropertyBag3;
                    string Tj_Command_Type = string.Empty;
                    // The name compared below comes from the -75528016 entry, or from -75528125
                    // when that is absent, and stays empty when neither exists.
                    if (fnt.ContainsKey2(StringResolver.Decode(-75528016)))
                    {
                        Tj_Command_Type = fnt.GetValue(StringResolver.Decode(-75528016)).ToString();
                    }
                    else if (fnt.ContainsKey2(StringResolver.Decode(-75528125)))
                    {
                        Tj_Command_Type = fnt.GetValue(StringResolver.Decode(-75528125)).ToString();
                    }

                    // For fonts of this subtype, a -75528085 entry whose text differs from the
                    // decoded -75528069 value sends the stream to ExtractCMapText; otherwise
                    // ExtractSimpleFontText handles it.
                    if (fnt.GetValue(StringResolver.Decode(-75527467)).ToString() == StringResolver.Decode(-75528098))
                    {
                        if (fnt.ContainsKey2(StringResolver.Decode(-75528085)) && !(fnt.GetValue(StringResolver.Decode(-75528085)).ToString() == StringResolver.Decode(-75528069)))
                        {
                            result = ExtractCMapText(stream, canvas, font_names, font_references);
                            return result;
                        }
                        result = ExtractSimpleFontText(stream, font_references, font_names, writer);
                        return result;
                    }

                    // A font with no -75528085 entry, or whose name equals any of these fourteen
                    // decoded values, goes to ExtractText, which reads the table built above.
                    if (!fnt.ContainsKey2(StringResolver.Decode(-75528085))
                        || Tj_Command_Type.Equals(StringResolver.Decode(-75528183))
                        || Tj_Command_Type.Equals(StringResolver.Decode(-75528152))
                        || Tj_Command_Type.Equals(StringResolver.Decode(-75528130))
                        || Tj_Command_Type.Equals(StringResolver.Decode(-75527742))
                        || Tj_Command_Type.Equals(StringResolver.Decode(-75527685))
                        || Tj_Command_Type.Equals(StringResolver.Decode(-75527800))
                        || Tj_Command_Type.Equals(StringResolver.Decode(-75527763))
                        || Tj_Command_Type.Equals(StringResolver.Decode(-75527848))
                        || Tj_Command_Type.Equals(StringResolver.Decode(-75527921))
                        || Tj_Command_Type.Equals(StringResolver.Decode(-75527906))
                        || Tj_Command_Type.Equals(StringResolver.Decode(-75527873))
                        || Tj_Command_Type.Equals(StringResolver.Decode(-75528490))
                        || Tj_Command_Type.Equals(StringResolver.Decode(-75528575))
                        || Tj_Command_Type.Equals(StringResolver.Decode(-75528557)))
                    {
                        result = ExtractText(stream);
                        return result;
                    }

                    // When -75528045 is present but is not a reference, its text selects
                    // ExtractText for the decoded -75528537 value and ExtractFontText for anything
                    // else. When it is a reference, it selects ExtractCMapText.
                    if (fnt.ContainsKey2(StringResolver.Decode(-75528045)))
                    {
                        if (fnt.GetValue(StringResolver.Decode(-75528045)) as ValueReference == null)
                        {
                            if (fnt.GetValue(StringResolver.Decode(-75528045)).ToString() == StringResolver.Decode(-75528537))
                            {
                                result = ExtractText(stream);
                                return result;
                            }
                            result = ExtractFontText(stream, font_references, font_names, writer);
                            return result;
                        }
                        result = ExtractCMapText(stream, canvas, font_names, font_references);
                        return result;
                    }

                    // Reached only when the fourteen-name test failed, which already proves a
                    // -75528085 entry exists, so this always leads to ExtractCMapText.
                    if (fnt.ContainsKey2(StringResolver.Decode(-75528085)))
                    {
                        result = ExtractCMapText(stream, canvas, font_names, font_references);
                        return result;
                    }
                }
            }
            // Still null here only when no font reference is a ValueReference.
            return result;
        }
        return null;
    }

    /// <summary>
    /// Reads literal strings only. At each font switch it resolves the named font through writer
    /// and records a kind from its -75527467 value. Bytes of a font whose kind is the decoded
    /// -75528586 value are emitted as they are; for other kinds, bytes in two ranges are shifted up
    /// by 29. Line breaks come from position commands whose window text changes and from three line
    /// commands.
    /// </summary>
    internal static string ExtractFontText(byte[] stream, List<PdfObject2> font_references, List<PdfName> font_names, DocumentWriter2 writer)
    {
        // The last known kind carries across font switches. A name not in font_names, or a subtype
        // matching none of the three values, keeps the previous kind.
        string font_kind = string.Empty;
        if (stream == null || stream.Length == 0)
        {
            return StringResolver.Decode(-75665965);
        }

        string result;
        try
        {
            string text = string.Empty;
            bool text_array = false;
            bool escaped = false;
            int string_state = 0;
            string last_position = string.Empty;
            char[] last_command_chars = new char[command_window_length];
            for (int last_commands = 0; last_commands < command_window_length; last_commands++)
            {
                last_command_chars[last_commands] = ' ';
            }

            for (int streamCounter = 0; streamCounter < stream.Length; streamCounter++)
            {
                char ch = (char)stream[streamCounter];

                // Unlike ExtractText, every font switch is examined. The scan keeps the last 'T'
                // followed by 'f', and the last '/' in the window starts the name.
                if (EndsWithCommand(new string[] { StringResolver.Decode(-75525749) }, last_command_chars))
                {
                    int name_of_tf_section_start_index = 0;
                    int name_of_tf_section_end_index = 0;
                    for (int position = 0; position < last_command_chars.Length; position++)
                    {
                        if (last_command_chars[position] == '/')
                        {
                            name_of_tf_section_start_index = position;
                        }
                        else if (position > 0 && last_command_chars[position] == 'f' && last_command_chars[position - 1] == 'T')
                        {
                            name_of_tf_section_end_index = position;
                        }
                    }

                    string full_tf_string = new string(last_command_chars);
                    string trimmed_tf_string = full_tf_string.Substring(name_of_tf_section_start_index + 1, (name_of_tf_section_end_index - 1) - name_of_tf_section_start_index);
                    int space_index = trimmed_tf_string.IndexOf(' ');
                    string font = trimmed_tf_string.Substring(0, space_index);

                    // The string is converted to PdfName for the lookup, and the same index picks
                    // the font reference. That reference must be a ValueReference that resolves to
                    // a dictionary with a -75527467 entry.
                    if (font_names.Contains((PdfName)font))
                    {
                        ValueReference Ds_Key = font_references[font_names.IndexOf((PdfName)font)] as ValueReference;
                        PropertyBag3 old_fnt = writer.WriteObject(Ds_Key) as PropertyBag3;
                        old_fnt.GetValue(StringResolver.Decode(-75528016))?.ToString();
                        if (old_fnt.GetValue(StringResolver.Decode(-75527467)).ToString() == StringResolver.Decode(-75528098))
                        {
                            font_kind = StringResolver.Decode(-75528626);
                        }
                        else if (old_fnt.GetValue(StringResolver.Decode(-75527467)).ToString() == StringResolver.Decode(-75528614))
                        {
                            font_kind = StringResolver.Decode(-75528598);
                        }
                        else if (old_fnt.GetValue(StringResolver.Decode(-75527467)).ToString() == StringResolver.Decode(-75528603))
                        {
                            font_kind = StringResolver.Decode(-75528586);
                        }
                    }
                }

                if (text_array)
                {
                    if (string_state == 0)
                    {
                        if (EndsWithCommand(new string[] { StringResolver.Decode(-75759538), StringResolver.Decode(-75525646) }, last_command_chars))
                        {
                            // The compared text is everything in the 50-character window between
                            // its first and last space, so it includes bytes older than the
                            // command's operands. Any difference from the stretch seen at the
                            // previous such command adds a line break.
                            string command_text = new string(last_command_chars);
                            int first_space = command_text.IndexOf(' ');
                            int last_space = command_text.LastIndexOf(' ');
                            string position_text = command_text.Substring(first_space, last_space - first_space);
                            if (position_text != last_position)
                            {
                                text += Environment.NewLine;
                            }
                            last_position = position_text;
                        }
                        else if (stream[streamCounter - 1] != 10)
                        {
                            if (EndsWithCommand(new string[] { StringResolver.Decode(-75668445), StringResolver.Decode(-75525800), StringResolver.Decode(-75673161) }, last_command_chars))
                            {
                                text += Environment.NewLine;
                            }
                        }
                    }

                    // The closing token ends the block only outside a string and appends the
                    // decoded -75665965 value.
                    if (string_state == 0 && EndsWithCommand(new string[] { StringResolver.Decode(-75526050) }, last_command_chars))
                    {
                        text_array = false;
                        text += StringResolver.Decode(-75665965);
                    }
                    else if (ch == '(' && string_state == 0 && !escaped)
                    {
                        string_state = 1;
                    }
                    else if (ch == ')' && string_state == 1 && !escaped)
                    {
                        string_state = 0;
                    }
                    else if (string_state == 1)
                    {
                        if (ch == '\\' && !escaped)
                        {
                            escaped = true;
                        }
                        else
                        {
                            if (font_kind == StringResolver.Decode(-75528586))
                            {
                                text += ch.ToString();
                            }
                            else if ((ch >= 3 && ch <= 'a') || (ch >= 'c' && ch < 226))
                            {
                                ch = (char)(ch + 29);
                                text += ch.ToString();
                            }
                            else if (last_command_chars[command_window_length - 1] == 0)
                            {
                                text += StringResolver.Decode(-75665965);
                            }
                            escaped = false;
                        }
                    }
                }

                for (int last_commands = 0; last_commands < command_window_length - 1; last_commands++)
                {
                    last_command_chars[last_commands] = last_command_chars[last_commands + 1];
                }
                last_command_chars[command_window_length - 1] = ch;

                // The block-opening token is tested after the push, so the delimiter that
                // completes it is not read as text.
                if (!text_array && EndsWithCommand(new string[] { StringResolver.Decode(-75525901) }, last_command_chars))
                {
                    text_array = true;
                }
            }
            result = text;
        }
        catch
        {
            result = StringResolver.Decode(-75665965);
        }
        return result;
    }

    /// <summary>
    /// Works in two phases. First, for every font it reads the -75528085 stream, cuts out one
    /// section, collects all angle-bracket tokens and builds a map from source code to target code.
    /// Second, it scans the content stream: hex strings are decoded through the current font's token
    /// list, literal strings through the current font's map, and buffered literal bytes are decoded
    /// when a command follows. The first phase runs outside any try block, so its failures reach
    /// the caller.
    /// </summary>
    internal static string ExtractCMapText(byte[] stream, DocumentCanvas canvas, List<PdfName> font_names, List<PdfObject2> font_references)
    {
        string result;
        if (font_names != null)
        {
            List<ObjectArray2> descendant_widths = new List<ObjectArray2>();
            // tj_list_of_ranges and tj_list_of_maps get one entry per font, left empty for fonts
            // without a -75528085 reference, so position font_index in them matches
            // font_names[font_index].
            List<List<string>> tj_list_of_ranges = new List<List<string>>();
            List<Dictionary<double, double>> tj_list_of_maps = new List<Dictionary<double, double>>();

            // There is no fallback writer here: a null canvas leaves it null, and the first
            // WriteObject call throws out of the method.
            DocumentWriter2 writer = null;
            if ((object)canvas is PageElement)
            {
                writer = ((object)canvas as PageElement).GetHost().apod();
            }
            else if (canvas != null)
            {
                writer = ((object)canvas as PdfPage4).GetRootContent().apod();
            }

            for (int x1 = 0; x1 < font_names.Count; x1++)
            {
                // Every entry of font_references is cast to ValueReference and resolved, and each
                // must resolve to a dictionary.
                ValueReference font_key = font_references[x1] as ValueReference;
                PropertyBag3 font_dictionary = writer.WriteObject(font_key) as PropertyBag3;
                ValueReference descendant_key = font_dictionary.GetValue(StringResolver.Decode(-75528045)) as ValueReference;
                // A descendant entry that is a reference must resolve to a dictionary; otherwise
                // GetValue is called on null and the exception reaches the caller.
                if (descendant_key != null)
                {
                    ObjectArray2 widths = (writer.WriteObject(descendant_key) as PropertyBag3).GetValue(StringResolver.Decode(-75528030)) as ObjectArray2;
                    descendant_widths.Add(widths);
                }

                ValueReference to_unicode_key = font_dictionary.GetValue(StringResolver.Decode(-75528085)) as ValueReference;
                if (to_unicode_key != null)
                {
                    PdfStream2 to_unicode = writer.WriteObject(to_unicode_key) as PdfStream2;
                    // The stream's filters are applied before its bytes are read as UTF-8 text.
                    to_unicode.ApplyFilterChain();
                    byte[] cmap_bytes = to_unicode.GetBytes();
                    string cmap = Encoding.UTF8.GetString(cmap_bytes, 0, cmap_bytes.Length);

                    // The second marker pair is tried only when both of the first are missing. The
                    // range markers decoded from -75528254 and -75528239, or their fallback pair,
                    // take over whenever the range start lies past index 0. The section starts 11
                    // characters after the chosen start marker's index and ends at the end marker;
                    // a missing marker makes Substring throw to the caller.
                    int section_start = cmap.IndexOf(StringResolver.Decode(-75528702));
                    int section_end = cmap.IndexOf(StringResolver.Decode(-75528688));
                    if (section_start < 0 && section_end < 0)
                    {
                        section_start = cmap.IndexOf(StringResolver.Decode(-75528672));
                        section_end = cmap.IndexOf(StringResolver.Decode(-75528656));
                    }
                    int range_start = cmap.IndexOf(StringResolver.Decode(-75528254));
                    int range_end = cmap.IndexOf(StringResolver.Decode(-75528239));
                    if (range_start < 0 && range_end < 0)
                    {
                        range_start = cmap.IndexOf(StringResolver.Decode(-75528218));
                        range_end = cmap.IndexOf(StringResolver.Decode(-75528310));
                    }
                    if (range_start > 0)
                    {
                        section_start = range_start;
                        section_end = range_end;
                    }

                    string section = cmap.Substring(section_start + 11, section_end - section_start - 11);
                    List<string> global_array_item_keys_2 = new List<string>();
                    string remaining = section;
                    int open_index = 0;
                    // Keys and values are codes stored as doubles, so the char lookups below
                    // compare the char's numeric value.
                    Dictionary<double, double> map = new Dictionary<double, double>();
                    // Collects every "<...>" token of the section in order; "<01> <0041>" gives
                    // "01" and "0041". The loop ends when no '<' or '>' remains.
                    while (open_index >= 0)
                    {
                        open_index = remaining.IndexOf('<');
                        int close_index = remaining.IndexOf('>');
                        if (open_index >= 0 && close_index >= 0)
                        {
                            string hex_value = remaining.Substring(open_index + 1, close_index - 1 - open_index);
                            global_array_item_keys_2.Add(hex_value);
                            remaining = remaining.Substring(close_index + 1, remaining.Length - 1 - close_index);
                        }
                        else
                        {
                            break;
                        }
                    }

                    // Tokens are judged as triples. If any triple has differing first and second
                    // tokens whose first and third tokens are equal in value, the whole list is
                    // read as triples. For example, "<20> <7E> <0020>" has "20" and "7E" differing
                    // and 0x20 equal to 0x0020, so it counts as a range list.
                    bool is_range = false;
                    for (int item = 0; item < global_array_item_keys_2.Count; item += 3)
                    {
                        if (item + 2 < global_array_item_keys_2.Count && global_array_item_keys_2[item] != global_array_item_keys_2[item + 1] && long.Parse(global_array_item_keys_2[item], NumberStyles.HexNumber) == long.Parse(global_array_item_keys_2[item + 2], NumberStyles.HexNumber))
                        {
                            is_range = true;
                            break;
                        }
                    }

                    // In pair mode, two different tokens map the first to the second, and two
                    // equal tokens followed by a third map the first to the third. Range mode maps
                    // only each triple's first code to its third, with no expansion, so "<20> <7E>
                    // <0020>" gives 0x20 to 0x20 only. A repeated source code makes Dictionary.Add
                    // throw, and an odd token count in pair mode reads past the list; both escape
                    // to the caller.
                    int index = 0;
                    while (index < global_array_item_keys_2.Count)
                    {
                        if (!is_range)
                        {
                            if (global_array_item_keys_2[index] != global_array_item_keys_2[index + 1])
                            {
                                map.Add(long.Parse(global_array_item_keys_2[index], NumberStyles.HexNumber), long.Parse(global_array_item_keys_2[index + 1], NumberStyles.HexNumber));
                                index += 2;
                            }
                            else if (index + 2 < global_array_item_keys_2.Count)
                            {
                                map.Add(long.Parse(global_array_item_keys_2[index], NumberStyles.HexNumber), long.Parse(global_array_item_keys_2[index + 2], NumberStyles.HexNumber));
                                index += 3;
                            }
                            else
                            {
                                map.Add(long.Parse(global_array_item_keys_2[index], NumberStyles.HexNumber), long.Parse(global_array_item_keys_2[index + 1], NumberStyles.HexNumber));
                                index += 2;
                            }
                        }
                        else if (index + 2 < global_array_item_keys_2.Count)
                        {
                            map.Add(long.Parse(global_array_item_keys_2[index], NumberStyles.HexNumber), long.Parse(global_array_item_keys_2[index + 2], NumberStyles.HexNumber));
                            index += 3;
                        }
                        else
                        {
                            break;
                        }
                    }
                    tj_list_of_maps.Add(map);
                    tj_list_of_ranges.Add(global_array_item_keys_2);
                }
                else
                {
                    tj_list_of_maps.Add(new Dictionary<double, double>());
                    tj_list_of_ranges.Add(new List<string>());
                }
            }

            // The null-or-empty check comes after the font parsing, so a bad font stream still
            // throws even when there is nothing to scan.
            if (stream == null || stream.Length == 0)
            {
                return StringResolver.Decode(-75665965);
            }

            string text = string.Empty;
            try
            {
                bool text_array = false;
                bool escaped = false;
                int string_state = 0;
                char[] last_command_chars = new char[command_window_length];
                for (int last_commands = 0; last_commands < command_window_length; last_commands++)
                {
                    last_command_chars[last_commands] = ' ';
                }
                // is_literal turns on at each '(' and is cleared when the string closes, so the
                // '<' branch decodes hex strings that appear outside literal strings.
                bool is_literal = false;
                // font is the name from the last font switch. font_index is found by comparing the
                // decoded -75671065 value plus that name with each font_names entry, and it keeps
                // its last value when nothing matches.
                string font = null;
                string hex_buffer = string.Empty;
                string font_subtype = string.Empty;
                int font_index = 0;
                // Bytes of literal strings in fonts of the -75528098 subtype are held here until a
                // command token flushes them. The buffer also receives the closing ')' and what
                // follows it, because ')' does not close the string while bytes are pending.
                List<byte> pending_bytes = new List<byte>();
                // Set by the first hex string of three digits or fewer and never cleared;
                // afterwards, long hex strings are split into two-digit codes.
                bool two_byte_codes = false;
                // Makes the first byte handled in string state after '(' be dropped. The '('
                // itself reaches that branch in the same pass and consumes the flag, so the bytes
                // that follow are handled.
                bool literal_started = false;

                for (int streamCounter = 0; streamCounter < stream.Length; streamCounter++)
                {
                    char ch = (char)stream[streamCounter];

                    // This variant stores the index of the 'T', so the substring ends at the space
                    // before it; the name is still the text up to the first space. A match
                    // requires whitespace in the last slot, so position + 1 stays inside the
                    // window.
                    if (EndsWithCommand(new string[] { StringResolver.Decode(-75525749) }, last_command_chars))
                    {
                        int name_of_tf_section_start_index = 0;
                        int name_of_tf_section_end_index = 0;
                        for (int position = 0; position < last_command_chars.Length; position++)
                        {
                            if (last_command_chars[position] == '/')
                            {
                                name_of_tf_section_start_index = position;
                            }
                            else if (last_command_chars[position] == 'T' && last_command_chars[position + 1] == 'f')
                            {
                                name_of_tf_section_end_index = position;
                            }
                        }
                        string full_tf_string = new string(last_command_chars);
                        string trimmed_tf_string = full_tf_string.Substring(name_of_tf_section_start_index + 1, name_of_tf_section_end_index - 1 - name_of_tf_section_start_index);
                        int space_index = trimmed_tf_string.IndexOf(' ');
                        font = trimmed_tf_string.Substring(0, space_index);
                    }

                    // When any of these five command tokens ends the window, buffered literal
                    // bytes are decoded and the string state is reset in every case. This also
                    // closes a string left open by a pending ')'.
                    if (EndsWithCommand(new string[] { StringResolver.Decode(-75668445), StringResolver.Decode(-75525800), StringResolver.Decode(-75525342), StringResolver.Decode(-75525646), StringResolver.Decode(-75673153) }, last_command_chars))
                    {
                        if (pending_bytes.Count > 0 && pending_bytes.Contains((byte)')'))
                        {
                            string decoded = string.Empty;
                            // Everything from the last ')' onward is dropped, then the bytes are
                            // read as big-endian UTF-16. If every resulting character is in the
                            // current font's map, the mapped text is used; for example, bytes 00
                            // 03 give code 3, which is emitted as its map target.
                            pending_bytes.RemoveRange(pending_bytes.LastIndexOf((byte)')'), pending_bytes.Count - pending_bytes.LastIndexOf((byte)')'));
                            string unicode_text = Encoding.BigEndianUnicode.GetString(pending_bytes.ToArray());
                            string ascii_text = Encoding.ASCII.GetString(pending_bytes.ToArray());
                            int mapped_count = 0;
                            for (int char_index = 0; char_index < unicode_text.Length; char_index++)
                            {
                                char code = unicode_text[char_index];
                                if (tj_list_of_maps.Count > font_index && tj_list_of_maps[font_index].ContainsKey(code))
                                {
                                    mapped_count++;
                                    decoded += ((char)tj_list_of_maps[font_index][code]).ToString();
                                }
                            }
                            pending_bytes.Clear();
                            // Otherwise each byte is looked up on its own through the ASCII
                            // decoding, which turns bytes above 127 into '?', and unmapped bytes
                            // are dropped.
                            if (mapped_count != unicode_text.Length)
                            {
                                decoded = string.Empty;
                                for (int char_index = 0; char_index < ascii_text.Length; char_index++)
                                {
                                    char code = ascii_text[char_index];
                                    if (tj_list_of_maps.Count > font_index && tj_list_of_maps[font_index].ContainsKey(code))
                                    {
                                        decoded += ((char)tj_list_of_maps[font_index][code]).ToString();
                                    }
                                }
                            }
                            text += decoded;
                        }
                        else
                        {
                            pending_bytes.Clear();
                        }
                        string_state = 0;
                        literal_started = false;
                        is_literal = false;
                    }

                    if (text_array)
                    {
                        // The closing token ends the block outside a string and appends the
                        // decoded -75665965 value.
                        if (string_state == 0 && EndsWithCommand(new string[] { StringResolver.Decode(-75526050) }, last_command_chars))
                        {
                            text_array = false;
                            text += StringResolver.Decode(-75665965);
                        }
                        else if (ch == '<' && string_state == 0 && !escaped)
                        {
                            // The digits between '<' and the next '>' are decoded right away.
                            // Because string_state becomes 1, they are also visited by the
                            // per-byte branch until '>' resets it.
                            if (!is_literal)
                            {
                                string_state = 1;
                                string hex_font_key_name = StringResolver.Decode(-75671065) + font;
                                for (int name_index = 0; name_index < font_names.Count; name_index++)
                                {
                                    if (hex_font_key_name.Equals(font_names[name_index].ToString()))
                                    {
                                        font_index = name_index;
                                        break;
                                    }
                                }
                                for (int tt = streamCounter; tt < stream.Length - 1; tt++)
                                {
                                    if (stream[tt] == '>')
                                    {
                                        byte[] temp = new byte[tt - streamCounter - 1];
                                        int ind_tem = 0;
                                        for (int tempi = streamCounter + 1; tempi < tt; tempi++)
                                        {
                                            temp[ind_tem] = stream[tempi];
                                            ind_tem++;
                                        }
                                        UTF8Encoding encoding = new UTF8Encoding();
                                        int iter = 0;
                                        int hex_length = tt - streamCounter - 1;
                                        byte[] bb = new byte[hex_length];
                                        // With four or more digits and two_byte_codes on, the
                                        // whole run is split into pairs once the last digit is
                                        // placed, and each pair is looked up. With two_byte_codes
                                        // off, every four digits form one code, so "<00410042>"
                                        // gives "AB".
                                        if (hex_length > 3)
                                        {
                                            for (int temp_index = 0; temp_index < hex_length; temp_index++)
                                            {
                                                bb[iter] = temp[temp_index];
                                                string hex_text = encoding.GetString(bb);
                                                int pair_index = 0;
                                                if (two_byte_codes && iter == hex_length - 1)
                                                {
                                                    char[] hex_chars = hex_text.ToCharArray();
                                                    for (int pair = 0; pair < hex_length / 2; pair++)
                                                    {
                                                        string code = null;
                                                        for (int digit = 0; digit < 2; digit++)
                                                        {
                                                            code += hex_chars[pair_index].ToString();
                                                            pair_index++;
                                                        }
                                                        // The lookup uses the current font's token list and
                                                        // takes the token after the match as the target.
                                                        // With tokens "01", "0041", the pair "01" gives
                                                        // 0x41, which is 'A'. A pair not in the list emits
                                                        // nothing.
                                                        int code_index = tj_list_of_ranges[font_index].IndexOf(code);
                                                        code_index++;
                                                        if (code_index > 0)
                                                        {
                                                            text += ((char)long.Parse(tj_list_of_ranges[font_index][code_index], NumberStyles.HexNumber)).ToString();
                                                        }
                                                    }
                                                    iter = 0;
                                                }
                                                else if (iter == 3 && !two_byte_codes)
                                                {
                                                    text += ((char)long.Parse(hex_text, NumberStyles.HexNumber)).ToString();
                                                    iter = 0;
                                                }
                                                else
                                                {
                                                    iter++;
                                                }
                                            }
                                            break;
                                        }

                                        // Three digits or fewer turn on two_byte_codes for the
                                        // rest of the stream and decode only the first two digits.
                                        // A one-digit string reads past temp and throws into the
                                        // catch.
                                        two_byte_codes = true;
                                        for (int digit = 0; digit < 2; digit++)
                                        {
                                            bb[iter] = temp[digit];
                                            if (iter == 1)
                                            {
                                                char[] hex_chars = encoding.GetString(bb).ToCharArray();
                                                string code = null;
                                                code += hex_chars[0].ToString();
                                                code += hex_chars[1].ToString();
                                                int code_index = tj_list_of_ranges[font_index].IndexOf(code);
                                                code_index++;
                                                if (code_index > 0)
                                                {
                                                    text += ((char)long.Parse(tj_list_of_ranges[font_index][code_index], NumberStyles.HexNumber)).ToString();
                                                }
                                                iter = 0;
                                            }
                                            else
                                            {
                                                iter++;
                                            }
                                        }
                                        break;
                                    }
                                }
                            }
                        }
                        else
                        {
                            // Every byte not handled by the '<' branch comes here. This includes
                            // the '(' that just opened a string, which continues into the string
                            // branch below in the same pass.
                            if (ch == '(' && string_state == 0 && !escaped)
                            {
                                string_state = 1;
                                is_literal = true;
                            }
                            else if (EndsWithCommand(new string[] { StringResolver.Decode(-75668445), StringResolver.Decode(-75525800), StringResolver.Decode(-75673161) }, last_command_chars))
                            {
                                text += Environment.NewLine;
                                literal_started = false;
                            }
                            else if (EndsWithCommand(new string[] { StringResolver.Decode(-75525342) }, last_command_chars))
                            {
                                string_state = 0;
                                literal_started = false;
                            }

                            // ')' ends the string only when nothing is buffered. In buffering
                            // fonts the string stays open until a command token flushes it.
                            if (ch == ')' && string_state == 1 && !escaped && pending_bytes.Count <= 0)
                            {
                                string_state = 0;
                                literal_started = false;
                                is_literal = false;
                            }

                            // '>' ends a hex string and discards a half-built digit pair; in
                            // literal mode it is an ordinary byte.
                            if (ch == '>' && string_state == 1 && !escaped)
                            {
                                if (!is_literal)
                                {
                                    string_state = 0;
                                    hex_buffer = string.Empty;
                                }
                            }
                            else if (string_state == 1)
                            {
                                if (ch == '\\' && !escaped)
                                {
                                    escaped = true;
                                }
                                else if ((ch >= 32 && ch <= 126) || (ch >= 128 && ch < 255))
                                {
                                    // The current font is resolved again for every byte. The
                                    // reference's GetValue must yield a dictionary with a
                                    // -75527467 entry.
                                    string font_key_name = StringResolver.Decode(-75671065) + font;
                                    for (int name_index = 0; name_index < font_names.Count; name_index++)
                                    {
                                        if (font_key_name.Equals(font_names[name_index].ToString()))
                                        {
                                            font_index = name_index;
                                            break;
                                        }
                                    }
                                    font_subtype = ((font_references[font_index] as ValueReference).GetValue() as PropertyBag3).GetValue(StringResolver.Decode(-75527467)).ToString();
                                    PropertyBag3 current_font = (font_references[font_index] as ValueReference).GetValue() as PropertyBag3;
                                    // When the font has a -75528085 entry and a parsed list exists
                                    // for this index, even tokens become source codes and odd
                                    // tokens become target codes for hex strings. Tokens "01",
                                    // "0041" give source 1 and target 0x41. The char cast cuts
                                    // values to 16 bits, and a value too large for Int32 makes
                                    // Convert.ToInt32 throw.
                                    if (current_font.ContainsKey2(StringResolver.Decode(-75528085)) && tj_list_of_ranges.Count > font_index)
                                    {
                                        List<string> ranges = tj_list_of_ranges[font_index];
                                        char[] source_codes = new char[ranges.Count];
                                        char[] target_codes = new char[ranges.Count];
                                        if (!is_literal)
                                        {
                                            int source_index = 0;
                                            for (int range_index = 0; range_index < ranges.Count; range_index += 2)
                                            {
                                                ulong source_value = Convert.ToUInt64(ranges[range_index], 16);
                                                source_codes[source_index] = (char)Convert.ToInt32(source_value.ToString());
                                                source_index++;
                                            }
                                            int target_index = 0;
                                            for (int range_index = 1; range_index < ranges.Count; range_index += 2)
                                            {
                                                ulong target_value = Convert.ToUInt64(ranges[range_index], 16);
                                                target_codes[target_index] = (char)Convert.ToInt32(target_value.ToString());
                                                target_index++;
                                            }
                                        }

                                        // For a hex pair, the first byte is stored only if the map
                                        // knows it, and it is stored as its mapped character. The
                                        // next byte is appended, the two are parsed as hex, and
                                        // the code is looked up among the source codes. A stored
                                        // '4' and byte '1' give 0x41, and a matching source emits
                                        // its target unless that target is 0.
                                        if (hex_buffer.Length == 0)
                                        {
                                            if (tj_list_of_maps[font_index].ContainsKey(ch))
                                            {
                                                hex_buffer += ((char)tj_list_of_maps[font_index][ch]).ToString();
                                            }
                                        }
                                        else if (hex_buffer.Length == 1 && !is_literal)
                                        {
                                            hex_buffer += ch.ToString();
                                            ulong code_value = Convert.ToUInt64(hex_buffer, 16);
                                            ch = (char)Convert.ToInt32(code_value.ToString());
                                            hex_buffer = string.Empty;
                                            for (int code_index = 0; code_index < source_codes.Length; code_index++)
                                            {
                                                if (ch == source_codes[code_index])
                                                {
                                                    ch = target_codes[code_index];
                                                    if (ch == 0)
                                                    {
                                                        break;
                                                    }
                                                    text += ch.ToString();
                                                    break;
                                                }
                                            }
                                        }
                                    }

                                    // Literal bytes: the first is dropped through literal_started.
                                    // After that, -75528098 fonts buffer each byte, fonts with a
                                    // map emit the mapped character or the byte itself, and other
                                    // fonts emit the byte as it is.
                                    if (is_literal)
                                    {
                                        if (literal_started)
                                        {
                                            if (font_subtype == StringResolver.Decode(-75528098))
                                            {
                                                pending_bytes.Add((byte)ch);
                                            }
                                            else if (current_font.ContainsKey2(StringResolver.Decode(-75528085)))
                                            {
                                                if (tj_list_of_maps.Count > font_index)
                                                {
                                                    if (tj_list_of_maps[font_index].ContainsKey(ch))
                                                    {
                                                        text += ((char)tj_list_of_maps[font_index][ch]).ToString();
                                                    }
                                                    else
                                                    {
                                                        text += ch.ToString();
                                                    }
                                                }
                                                else
                                                {
                                                    text += ch.ToString();
                                                }
                                            }
                                            else
                                            {
                                                text += ch.ToString();
                                            }
                                        }
                                        else
                                        {
                                            literal_started = true;
                                        }
                                    }
                                }
                                else
                                {
                                    string font_key_name = StringResolver.Decode(-75671065) + font;
                                    for (int name_index = 0; name_index < font_names.Count; name_index++)
                                    {
                                        if (font_key_name.Equals(font_names[name_index].ToString()))
                                        {
                                            font_index = name_index;
                                            break;
                                        }
                                    }
                                    font_subtype = ((font_references[font_index] as ValueReference).GetValue() as PropertyBag3).GetValue(StringResolver.Decode(-75527467)).ToString();
                                    if (tj_list_of_ranges.Count > font_index && tj_list_of_ranges[font_index].Count > 0)
                                    {
                                        List<string> ranges = tj_list_of_ranges[font_index];
                                        char[] source_codes = new char[ranges.Count];
                                        char[] target_codes = new char[ranges.Count];
                                        int source_index = 0;
                                        for (int range_index = 0; range_index < ranges.Count; range_index += 2)
                                        {
                                            ulong source_value = Convert.ToUInt64(ranges[range_index], 16);
                                            source_codes[source_index] = (char)Convert.ToInt32(source_value.ToString());
                                            source_index++;
                                        }

                                        int range_position = 0;
                                        int target_index = 0;
                                        while (range_position < ranges.Count)
                                        {
                                            while (ranges[range_position].Length < 4)
                                            {
                                                range_position++;
                                            }
                                            ulong target_value = Convert.ToUInt64(ranges[range_position], 16);
                                            char target_char = (char)Convert.ToInt32(target_value.ToString());
                                            if (range_position > 2 && ranges[range_position - 1] != ranges[range_position - 2])
                                            {
                                                target_codes[target_index] = target_char;
                                                target_codes[target_index + 1] = (char)(target_char + 1);
                                                target_index += 2;
                                            }
                                            else
                                            {
                                                target_codes[target_index] = target_char;
                                                target_index++;
                                            }
                                            range_position += 2;
                                        }

                                        // Here the first byte of a pair is stored raw, without the
                                        // map lookup used for printable bytes.
                                        if (hex_buffer.Length == 0)
                                        {
                                            hex_buffer += ch.ToString();
                                        }
                                        else if (hex_buffer.Length == 1 && !is_literal)
                                        {
                                            hex_buffer += ch.ToString();
                                            ulong code_value = Convert.ToUInt64(hex_buffer, 16);
                                            ch = (char)Convert.ToInt32(code_value.ToString());
                                            hex_buffer = string.Empty;
                                            for (int code_index = 0; code_index < source_codes.Length; code_index++)
                                            {
                                                if (ch == source_codes[code_index])
                                                {
                                                    ch = target_codes[code_index];
                                                    if (ch == 0)
                                                    {
                                                        break;
                                                    }
                                                    text += ch.ToString();
                                                    break;
                                                }
                                            }
                                        }

                                        // In literal mode, a byte value n from 1 up to one less
                                        // than the array length emits target_codes[n-1]; with the
                                        // targets above, byte 1 gives 0x41. Bytes of -75528098
                                        // fonts are buffered instead.
                                        if (is_literal)
                                        {
                                            if (font_subtype == StringResolver.Decode(-75528098))
                                            {
                                                pending_bytes.Add((byte)ch);
                                            }
                                            else if (ch > 0 && ch < target_codes.Length)
                                            {
                                                text += target_codes[ch - 1].ToString();
                                            }
                                        }
                                    }
                                }
                                // Any byte other than an opening backslash ends an escape here.
                                escaped = false;
                            }
                        }
                    }

                    // Same one-byte window push as in the other scanners; the block-opening check
                    // follows it.
                    for (int last_commands = 0; last_commands < command_window_length - 1; last_commands++)
                    {
                        last_command_chars[last_commands] = last_command_chars[last_commands + 1];
                    }
                    last_command_chars[command_window_length - 1] = ch;

                    if (!text_array && EndsWithCommand(new string[] { StringResolver.Decode(-75525901) }, last_command_chars))
                    {
                        text_array = true;
                    }
                }
                result = text;
            }
            catch
            {
                result = StringResolver.Decode(-75665965);
            }
        }
        else
        {
            return StringResolver.Decode(-75665965);
        }

        return result;
    }

    /// <summary>
    /// Like ExtractFontText, it reads literal strings only and classifies the font at each switch.
    /// A -75528098 font can additionally be marked identity-encoded, and its bytes are then emitted
    /// unchanged. Line breaks come from the -75759538 token, from a '-' at the start of a line and
    /// from the three line commands. A backslash followed by one particular four-byte sequence is
    /// skipped as a whole.
    /// </summary>
    internal static string ExtractSimpleFontText(byte[] stream, List<PdfObject2> font_references, List<PdfName> font_names, DocumentWriter2 writer)
    {
        string font_kind = string.Empty;
        if (stream == null || stream.Length == 0)
        {
            return StringResolver.Decode(-75665965);
        }

        string result;
        try
        {
            string text = string.Empty;
            bool text_array = false;
            bool escaped = false;
            int string_state = 0;
            // Set when a -75528098 font names one of two decoded encodings, and cleared when such
            // a font also has a -75528085 reference. A switch to a font of another subtype leaves
            // it unchanged.
            bool identity_encoding = false;
            char[] last_command_chars = new char[command_window_length];
            for (int last_commands = 0; last_commands < command_window_length; last_commands++)
            {
                last_command_chars[last_commands] = ' ';
            }

            for (int streamCounter = 0; streamCounter < stream.Length; streamCounter++)
            {
                char ch = (char)stream[streamCounter];

                if (EndsWithCommand(new string[] { StringResolver.Decode(-75525749) }, last_command_chars))
                {
                    int name_of_tf_section_start_index = 0;
                    int name_of_tf_section_end_index = 0;
                    for (int position = 0; position < last_command_chars.Length; position++)
                    {
                        if (last_command_chars[position] == '/')
                        {
                            name_of_tf_section_start_index = position;
                        }
                        else if (position > 0 && last_command_chars[position] == 'f' && last_command_chars[position - 1] == 'T')
                        {
                            name_of_tf_section_end_index = position;
                        }
                    }

                    string full_tf_string = new string(last_command_chars);
                    string trimmed_tf_string = full_tf_string.Substring(name_of_tf_section_start_index + 1, (name_of_tf_section_end_index - 1) - name_of_tf_section_start_index);
                    int space_index = trimmed_tf_string.IndexOf(' ');
                    string font = trimmed_tf_string.Substring(0, space_index);

                    if (font_names.Contains((PdfName)font))
                    {
                        ValueReference Ds_Key = font_references[font_names.IndexOf((PdfName)font)] as ValueReference;
                        PropertyBag3 old_fnt = writer.WriteObject(Ds_Key) as PropertyBag3;
                        old_fnt.GetValue(StringResolver.Decode(-75528016))?.ToString();
                        if (old_fnt.GetValue(StringResolver.Decode(-75527467)).ToString() == StringResolver.Decode(-75528098))
                        {
                            font_kind = StringResolver.Decode(-75528626);
                            if (old_fnt.ContainsKey2(StringResolver.Decode(-75528045)))
                            {
                                // The -75528045 entry counts only when it is a name; a reference
                                // or any other object leaves identity_encoding as it was.
                                PdfName cmapEncodingName = old_fnt.GetValue(StringResolver.Decode(-75528045)) as PdfName;
                                if (cmapEncodingName != null)
                                {
                                    if (cmapEncodingName.GetName() == StringResolver.Decode(-75528296) || cmapEncodingName.GetName() == StringResolver.Decode(-75528279))
                                    {
                                        identity_encoding = true;
                                    }
                                }
                            }
                            if (old_fnt.ContainsKey2(StringResolver.Decode(-75528085)) && (old_fnt.GetValue(StringResolver.Decode(-75528085)) as ValueReference != null && identity_encoding))
                            {
                                identity_encoding = false;
                            }
                        }
                        else if (old_fnt.GetValue(StringResolver.Decode(-75527467)).ToString() == StringResolver.Decode(-75528614))
                        {
                            font_kind = StringResolver.Decode(-75528598);
                        }
                    }
                }

                if (text_array)
                {
                    if (string_state == 0)
                    {
                        // Only the -75759538 token adds a position break here, with no comparison
                        // of operands.
                        if (EndsWithCommand(new string[] { StringResolver.Decode(-75759538) }, last_command_chars))
                        {
                            text += Environment.NewLine;
                        }
                        else if (stream[streamCounter - 1] == 10 && ch == '-')
                        {
                            if (!text.EndsWith(Environment.NewLine))
                            {
                                text += Environment.NewLine;
                            }
                        }
                        else if (EndsWithCommand(new string[] { StringResolver.Decode(-75668445), StringResolver.Decode(-75525800), StringResolver.Decode(-75673161) }, last_command_chars))
                        {
                            text += Environment.NewLine;
                        }
                    }

                    // The closing token ends the block outside a string and appends the decoded
                    // -75665965 value.
                    if (string_state == 0 && EndsWithCommand(new string[] { StringResolver.Decode(-75526050) }, last_command_chars))
                    {
                        text_array = false;
                        text += StringResolver.Decode(-75665965);
                    }
                    else if (ch == '(' && string_state == 0 && !escaped)
                    {
                        string_state = 1;
                    }
                    else if (ch == ')' && string_state == 1 && !escaped)
                    {
                        string_state = 0;
                    }
                    else if (string_state == 1)
                    {
                        if (ch == '\\' && !escaped)
                        {
                            // The four bytes starting at the backslash are compared with the
                            // decoded -75528258 value. On a match, the backslash and the next
                            // three bytes are skipped and none of them enter the window. escaped
                            // stays on, so the byte after them is emitted as an escaped byte.
                            escaped = true;
                            char[] next_chars = new char[4];
                            if (stream.Length >= streamCounter + 4)
                            {
                                Array.Copy(stream, streamCounter, next_chars, 0, 4);
                                if (new string(next_chars) == StringResolver.Decode(-75528258))
                                {
                                    streamCounter += 3;
                                    continue;
                                }
                            }
                        }
                        else
                        {
                            // A -75528598 font emits printable bytes, and an identity-encoded
                            // -75528626 font emits every byte. Otherwise a -75528626 font shifts
                            // bytes 3 to 97 and 99 to 225 up by 29. Any other byte appends the
                            // decoded -75665965 value only after a 0 byte.
                            if (font_kind == StringResolver.Decode(-75528598) && ((ch >= 32 && ch <= 126) || (ch >= 128 && ch < 255)))
                            {
                                text += ch.ToString();
                            }
                            else if (font_kind == StringResolver.Decode(-75528626) && identity_encoding)
                            {
                                text += ch.ToString();
                            }
                            else if (font_kind == StringResolver.Decode(-75528626) && ((ch >= 3 && ch <= 'a') || (ch >= 'c' && ch < 226)))
                            {
                                ch = (char)(ch + 29);
                                text += ch.ToString();
                            }
                            else if (last_command_chars[command_window_length - 1] == 0)
                            {
                                text += StringResolver.Decode(-75665965);
                            }
                            escaped = false;
                        }
                    }
                }

                for (int last_commands = 0; last_commands < command_window_length - 1; last_commands++)
                {
                    last_command_chars[last_commands] = last_command_chars[last_commands + 1];
                }
                last_command_chars[command_window_length - 1] = ch;

                if (!text_array && EndsWithCommand(new string[] { StringResolver.Decode(-75525901) }, last_command_chars))
                {
                    text_array = true;
                }
            }
            result = text;
        }
        catch
        {
            result = StringResolver.Decode(-75665965);
        }
        return result;
    }

    /// <summary>
    /// Checks the last four window slots: the last and the fourth-last must be a space, CR or LF,
    /// and the two in between must equal the token's first two characters. " AB\n" matches token
    /// "AB", but "xAB " does not. For a one-character token only the third-last slot is compared
    /// and the second-last may be anything, so " A? " matches "A". Characters past a token's second
    /// are never compared, and a tab does not count as whitespace.
    /// </summary>
    private static bool EndsWithCommand(string[] searchStrings, char[] charC)
    {
        foreach (string s in searchStrings)
        {
            if (s.Length > 1)
            {
                if (charC[command_window_length - 3] == s[0] && charC[command_window_length - 2] == s[1] && (charC[command_window_length - 1] == ' ' || charC[command_window_length - 1] == '\r' || charC[command_window_length - 1] == '\n') && (charC[command_window_length - 4] == ' ' || charC[command_window_length - 4] == '\r' || charC[command_window_length - 4] == '\n'))
                {
                    return true;
                }
            }
            else
            {
                if (charC[command_window_length - 3] == s[0])
                {
                    if (charC[command_window_length - 1] == ' ' || charC[command_window_length - 1] == '\r' || charC[command_window_length - 1] == '\n')
                    {
                        if (charC[command_window_length - 4] == ' ' || charC[command_window_length - 4] == '\r' || charC[command_window_length - 4] == '\n')
                        {
                            return true;
                        }
                    }
                }
            }
        }
        return false;
    }

    /// <summary>
    /// Linear search through standard_name_map that decodes both ids of each row on every call. The
    /// first row whose decoded key equals the input returns its decoded value; null or an unmatched
    /// name comes back unchanged.
    /// </summary>
    internal static string MapStandardName(string fontTypePdf)
    {
        if (fontTypePdf != null)
        {
            for (int index = 0; index < standard_name_map.GetLength(0); index++)
            {
                if (fontTypePdf == StringResolver.Decode(standard_name_map[index, 0]))
                {
                    return StringResolver.Decode(standard_name_map[index, 1]);
                }
            }
        }
        return fontTypePdf;
    }

    /// <summary>
    /// Same search over encoding_name_map. Several rows share a target, so different names can give
    /// the same result, and null or an unmatched input is returned as given.
    /// </summary>
    internal static string MapEncodingName(string fontTypePdf)
    {
        if (fontTypePdf != null)
        {
            for (int index = 0; index < encoding_name_map.GetLength(0); index++)
            {
                if (fontTypePdf == StringResolver.Decode(encoding_name_map[index, 0]))
                {
                    return StringResolver.Decode(encoding_name_map[index, 1]);
                }
            }
        }
        return fontTypePdf;
    }
}
