/*
 * Computes Reed-Solomon error-correction codewords over GF(256). The message codewords, read from
 * 8-bit binary strings, form a polynomial that is divided by the generator polynomial using log
 * and antilog lookups in galoisField, and the remainder is returned. Polynomials are dictionaries
 * from exponent to coefficient and are switched between integer and exponent notation as each step
 * needs. symbolCount must first hold the number of correction codewords wanted, and afterwards it
 * holds the number produced.
 */
using System;
using System.Collections.Generic;

internal sealed class HuffmanDecoder2
{
	private int level;

	private int symbolCount;

	private int bitCount;

	private string[] symbols;

	private int[] generatorPolynomial;

	private int[] galoisField;

	private int[] messageCodewords;

	private QrCodeTables tables;

	internal void SetSymbols(string[] value)
	{
		symbols = value;
	}

	internal string[] GetSymbols()
	{
		return symbols;
	}

	internal void SetBitCount(int value)
	{
		bitCount = value;
	}

	internal int GetBitCount()
	{
		return bitCount;
	}

	internal void SetSymbolCount(int value)
	{
		symbolCount = value;
	}

	internal int GetSymbolCount()
	{
		return symbolCount;
	}

	private void LoadCodewords(string[] a)
	{
		for (int i = 0; i < a.Length; i++)
		{
			// Parses each string as base 2, so "01000001" gives 65; messageCodewords must already
			// be at least as long as a.
			messageCodewords[i] = Convert.ToInt32(a[i], 2);
		}
	}

	private string[] ToBinaryStrings(int[] a)
	{
		string[] array = new string[symbolCount];
		for (int i = 0; i < symbolCount; i++)
		{
			string text = Convert.ToString(a[i], 2);
			// Left-pads to 8 bits; a value above 255 would give a negative count and throw.
			string text2 = new string('0', 8 - text.Length);
			array[i] = text2 + text;
		}
		return array;
	}

	private int[] ComputeErrorCorrection()
	{
		Dictionary<int, int> dictionary = new Dictionary<int, int>();
		for (int i = 0; i < messageCodewords.Length; i++)
		{
			dictionary.Add(messageCodewords.Length - 1 - i, messageCodewords[i]);
		}
		Dictionary<int, int> dictionary2 = new Dictionary<int, int>();
		for (int j = 0; j < generatorPolynomial.Length; j++)
		{
			dictionary2.Add(generatorPolynomial.Length - 1 - j, GetLog(generatorPolynomial[j], galoisField));
		}
		Dictionary<int, int> dictionary3 = new Dictionary<int, int>();
		foreach (KeyValuePair<int, int> item in dictionary)
		{
			dictionary3.Add(item.Key + symbolCount, item.Value);
		}
		dictionary = dictionary3;
		// Aligns the generator's top exponent with the message's. With 16 message codewords,
		// symbolCount 10 and 11 generator terms, num is 15, so both lead at exponent 25.
		int num = messageCodewords.Length + symbolCount - generatorPolynomial.Length;
		dictionary3 = new Dictionary<int, int>();
		foreach (KeyValuePair<int, int> item2 in dictionary2)
		{
			dictionary3.Add(item2.Key + num, item2.Value);
		}
		dictionary2 = dictionary3;
		Dictionary<int, int> dictionary4 = dictionary;
		for (int k = 0; k < dictionary.Count; k++)
		{
			int key = GetHighestKey(dictionary4);
			// A zero leading term is just dropped; k still advances, so the next generator shift
			// stays aligned one exponent lower.
			if (dictionary4[key] == 0)
			{
				dictionary4.Remove(key);
				continue;
			}
			Dictionary<int, int> dictionary5 = ToAlphaNotation(dictionary4);
			int multiplier = dictionary5[GetHighestKey(dictionary5)];
			Dictionary<int, int> a = MultiplyGenerator(dictionary2, multiplier, k);
			a = ToIntegerNotation(a);
			// The XOR cancels the leading term, which XorPolynomials then removes, so the
			// remainder loses one exponent per step.
			dictionary4 = (a = XorPolynomials(dictionary4, a));
		}
		symbolCount = dictionary4.Count;
		List<int> list = new List<int>();
		foreach (KeyValuePair<int, int> item3 in dictionary4)
		{
			list.Add(item3.Value);
		}
		return list.ToArray();
	}

	private Dictionary<int, int> XorPolynomials(Dictionary<int, int> a, Dictionary<int, int> b)
	{
		Dictionary<int, int> dictionary = new Dictionary<int, int>();
		Dictionary<int, int> dictionary2 = new Dictionary<int, int>();
		Dictionary<int, int> dictionary3 = new Dictionary<int, int>();
		if (a.Count >= b.Count)
		{
			dictionary2 = a;
			dictionary3 = b;
		}
		else
		{
			dictionary2 = b;
			dictionary3 = a;
		}
		int key = GetHighestKey(a);
		int key2 = GetHighestKey(dictionary3);
		int num = 0;
		foreach (KeyValuePair<int, int> item in dictionary2)
		{
			// Exponents count down from a's highest key, and missing terms of the shorter
			// polynomial count as 0.
			dictionary.Add(key - num, item.Value ^ ((dictionary3.Count > num) ? dictionary3[key2 - num] : 0));
			num++;
		}
		int key3 = GetHighestKey(dictionary);
		dictionary.Remove(key3);
		return dictionary;
	}

	private Dictionary<int, int> MultiplyGenerator(Dictionary<int, int> dictionnary, int multiplier, int step)
	{
		Dictionary<int, int> dictionary = new Dictionary<int, int>();
		foreach (KeyValuePair<int, int> item in dictionnary)
		{
			// Adding exponents mod 255 multiplies the coefficients in GF(256), so 200 + 100 gives
			// 45; the keys also move down by step.
			dictionary.Add(item.Key - step, (item.Value + multiplier) % 255);
		}
		return dictionary;
	}

	private Dictionary<int, int> ToIntegerNotation(Dictionary<int, int> dictionnary)
	{
		Dictionary<int, int> dictionary = new Dictionary<int, int>();
		foreach (KeyValuePair<int, int> item in dictionnary)
		{
			dictionary.Add(item.Key, GetAntilog(item.Value, galoisField));
		}
		return dictionary;
	}

	private Dictionary<int, int> ToAlphaNotation(Dictionary<int, int> dictionnary)
	{
		Dictionary<int, int> dictionary = new Dictionary<int, int>();
		foreach (KeyValuePair<int, int> item in dictionnary)
		{
			if (item.Value != 0)
			{
				dictionary.Add(item.Key, GetLog(item.Value, galoisField));
			}
		}
		return dictionary;
	}

	/// <summary>
	/// Starts from 0, so an empty dictionary, or one with only negative keys, yields 0.
	/// </summary>
	private int GetHighestKey(Dictionary<int, int> dictionary)
	{
		int num = 0;
		foreach (KeyValuePair<int, int> item in dictionary)
		{
			if (item.Key > num)
			{
				num = item.Key;
			}
		}
		return num;
	}

	private int GetAntilog(int places, int[] array)
	{
		// Exponents up to 510 are folded once; larger ones are not.
		if (places > 255)
		{
			places -= 255;
		}
		return array[places];
	}

	private int GetLog(int places, int[] array)
	{
		// Linear search; a value not found in the table yields array.Length.
		int i;
		for (i = 0; i < array.Length; i++)
		{
			if (places == array[i])
			{
				break;
			}
		}
		return i;
	}

	private int[] ToIntegers(int[] a, int[] b)
	{
		int[] result = new int[a.Length];
		for (int i = 0; i < a.Length; i++)
		{
			// Folds each exponent once and writes it back into a, then looks it up in b.
			if (a[i] > 255)
			{
				a[i] -= 255;
			}
			result[i] = b[a[i]];
		}
		return result;
	}
}
