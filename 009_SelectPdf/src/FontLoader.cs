/*
 * Resolves a font name and style to one of the installed Windows font files and loads it, keeping
 * one loaded font per key. GetFont checks the cache. CreateFont turns the name and style into a
 * search string and reads the chosen file's bytes. FindFontFile searches the value names under the
 * Windows Fonts registry key, first for an exact match and then by a word-based score, and falls
 * back to Arial.
 */
#nullable enable
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using Microsoft.Win32;

#nullable disable
internal sealed class FontLoader
{
	private readonly Dictionary<FontKey, FontBase2> cache;

	/// <summary>
	/// The fonts folder is taken as a sibling of the system directory, so C:\Windows\System32 gives
	/// C:\Windows\Fonts.
	/// </summary>
	private readonly string fontsFolder = Path.Combine(Directory.GetParent(Environment.GetFolderPath(Environment.SpecialFolder.System)).FullName, "Fonts");

	public FontLoader()
	{
		cache = new Dictionary<FontKey, FontBase2>();
	}

	internal FontBase2 GetFont(FontKey key)
	{
		var name = key.GetName();
		var style = key.GetStyle();
		// Each distinct key is resolved and read from disk once; later requests return the same
		// font instance.
		if (!cache.TryGetValue(key, out var font))
		{
			font = CreateFont(name, style);
			cache[key] = font;
		}

		return font;
	}

	internal FontFile CreateFont(string name, FontStyle fstyle)
	{
		if (string.IsNullOrEmpty(name))
		{
			name = "arial";
		}

		// Style is encoded as suffixes on the lower-cased name, so "Arial" with Bold and Italic
		// becomes "arialbi", which is then searched for as one word.
		name = name.ToLower();
		if ((fstyle & FontStyle.Bold) == FontStyle.Bold)
		{
			name += "b";
		}

		if ((fstyle & FontStyle.Italic) == FontStyle.Italic)
		{
			name += "i";
		}

		// When the registry value is already a rooted path, Path.Combine returns it unchanged;
		// otherwise the value is resolved inside the fonts folder.
		return new FontFile(new BinaryPacketReader(File.ReadAllBytes(Path.GetFullPath(Path.Combine(fontsFolder, FindFontFile(name))))));
	}

	internal string FindFontFile(string name)
	{
		List<string> list = null;
		name = name.ToLower();
		using RegistryKey fontsKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\Windows NT\\CurrentVersion\\Fonts");
		string[] valueNames = fontsKey.GetValueNames();
		var source = new List<string>(valueNames);
		var list2 = new List<string>();
		foreach (var item in source)
		{
			list = list2;
			var entry = item;
			if (entry.ToLower().Contains(name))
			{
				list.Add(entry);
			}

			entry = entry.ToLower();
			// The first pass returns as soon as a lower-cased value name equals the search string
			// once the "(truetype)" and "(opentype)" markers are removed and surrounding spaces trimmed.
			if (entry.Replace("(truetype)", string.Empty).ToLower().Replace("(opentype)", string.Empty)
				    .Trim().Equals(name))
			{
				return (string)fontsKey.GetValue(item);
			}
		}

		// This file is used when no value name scores above zero.
		var bestFile = "ARIAL.TTF";
		var bestScore = 0;

        foreach (string valueName in valueNames)
        {
            var text = valueName.ToLower();
            var score = 0;
            string[] array = name.Split(new[]
                                        {
                                            " ", ",", "-", "_"
                                        },
                                        StringSplitOptions.RemoveEmptyEntries);

            foreach (var part in array)
            {
                if (text.Contains(part))
                {
                    score++;
                }
                else
                {
                    score--;
                }

                // Doubling after each part gives later parts more weight. For "times new roman"
                // with every part present, the score goes 2, 6, 14; if only "roman" is missing, it
                // ends at 10.
                score *= 2;
            }

            // The comparison is strict, so on a tie the first value name that reached the top
            // score is kept.
            if (score > bestScore)
            {
                bestScore = score;
                bestFile = (string)fontsKey.GetValue(valueName);
            }
        }

		return bestFile;
	}
}
