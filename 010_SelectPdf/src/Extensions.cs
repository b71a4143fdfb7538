/*
 * Extension helpers that adapt strings, StringBuilders, streams, lists, collections, dictionaries,
 * stacks and random numbers to calls that take end indexes, report -1 at end of stream, or remove
 * in bulk in place. The methods are independent, except that RemoveIn and RetainIn share
 * KeepMatching, RemoveNotIn builds on RemoveAllOf, and the byte-buffer helpers combine WriteBytes
 * with ToByteArray.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Text.RegularExpressions;

internal static class Extensions
{
#region String Extension

/// <summary>
/// endIndex is exclusive: Slice("abcdef", 1, 4) returns "bcd". An endIndex below startIndex makes
/// Substring throw.
/// </summary>
public static string Slice(this string suffix, int startIndex, int endIndex)
{
return suffix.Substring(startIndex, endIndex - startIndex);
}

/// <summary>
/// A null separators string becomes an empty char array, and String.Split then splits on
/// whitespace.
/// </summary>
public static string[] Split(this string s, string separators)
{
return s.Split((separators ?? string.Empty).ToCharArray());
}

public static bool IsMatch(this string input, string pattern)
{
return Regex.IsMatch(input, pattern);
}

#endregion

#region StringBuilder Extension

/// <summary>
/// Uses the same exclusive-end convention as Slice, applied to the builder's current text.
/// </summary>
public static string SliceBuilder(this System.Text.StringBuilder suffix, int startIndex, int endIndex)
{
return suffix.ToString(startIndex, endIndex - startIndex);
}

/// <summary>
/// Copies endIndex - startIndex characters, because the library overload takes a count rather than
/// an end index.
/// </summary>
public static void CopyTo(this System.Text.StringBuilder sb, int startIndex, int endIndex, char[] destination, int destinationIndex)
{
sb.CopyTo(startIndex, destination, destinationIndex, endIndex - startIndex);
}

#endregion

#region Stream Extension

public static bool EqualsIgnoreCase(this string searchWhat, string path)
{
return String.Equals(searchWhat, path, StringComparison.OrdinalIgnoreCase);
}

public static void Clear(this MemoryStream stream)
{
stream.SetLength(0);
}

public static void WriteByte(this Stream stream, int incomingByte)
{
stream.WriteByte((byte)incomingByte);
}

/// <summary>
/// Return the next byte in the stream.
/// </summary>
/// <param name="stream">Read Stream</param>
/// <returns>The unsigned value of the byte as an int, or -1 if the end of the stream has been reached.</returns>
public static int ReadByte(this Stream stream)
{
return stream.ReadByte();
}

/// <summary>
/// Read all or part of the buffer from the stream.
/// </summary>
/// <param name="stream">Read stream</param>
/// <param name="read">Buffer to fill from the stream</param>
/// <returns>The total number of bytes read into the buffer, or -1 if the end of the stream has been reached.</returns>
public static int ReadChunk(this Stream stream, byte[] read)
{
int numRead = stream.Read(read, 0, read.Length);
// A zero-byte read is reported as -1, so a request for zero bytes also returns -1, not 0.
return numRead >= 1 ? numRead : -1;
}

/// <summary>
/// Read the specified number of bytes into a buffer at the specified offset.
/// </summary>
/// <param name="stream">Read stream</param>
/// <param name="buffer">Buffer to fill with bytes from the stream</param>
/// <param name="offset">Offest in the buffer that is first filled with bytes</param>
/// <param name="len">Number of bytes to read from the stream/fill the buffer with</param>
/// <returns>The total number of bytes read into the buffer, or -1 if the end of the stream has been reached.</returns>
public static int ReadChunk(this Stream stream, byte[] buffer, int offset, int len)
{
int numRead = stream.Read(buffer, offset, len);
// Maps 0 to -1 in the same way as the whole-buffer overload.
return numRead >= 1 ? numRead : -1;
}

public static void WriteAll(this Stream outStream, byte[] byteBuf)
{
outStream.Write(byteBuf, 0, byteBuf.Length);
}

/// <summary>
/// Keeps reading until count bytes arrive, since Read may return fewer; throws EndOfStreamException
/// if the reader runs dry first.
/// </summary>
public static void ReadExactly(this BinaryReader reader, byte[] buffer, int offset, int count)
{
if (count < 0)
throw new IndexOutOfRangeException();
int total = 0;
while (total < count)
{
int read = reader.Read(buffer, offset + total, count - total);
if (read <= 0)
throw new EndOfStreamException();
total += read;
}
}

#endregion

#region String->byte[] <conversion>

/// <summary>
/// Get the bytes that represent the string in UTF-8.
/// </summary>
/// <param name="toConvert">String to convert</param>
/// <returns>A byte array</returns>
public static byte[] ToUtf8Bytes(this string toConvert)
{
return System.Text.Encoding.UTF8.GetBytes(toConvert);
}

public static byte[] EncodeWithName(this string s, string encoding)
{
return EncodingFactory.gom(encoding).GetBytes(s);
}

public static byte[] GetBytes(this string s, System.Text.Encoding encoding)
{
return encoding.GetBytes(s);
}

#endregion

#region Arrays

/// <summary>
/// Fills the caller's array when it is big enough and writes default(T) just after the last element
/// if there is room. For example, 3 items in a 5-slot array leave index 3 as default and index 4
/// untouched. Otherwise a new array of exactly Count is returned.
/// </summary>
public static T[] ToArrayInto<T>(this ICollection<T> collection, T[] array)
{
int count = collection.Count;
if (count <= array.Length)
{
collection.CopyTo(array, 0);
if (count != array.Length)
array[count] = default(T);
return array;
}
T[] result = new T[count];
collection.CopyTo(result, 0);
return result;
}

public static T[] ToArray<T>(this ICollection<T> collection)
{
T[] result = new T[collection.Count];
collection.CopyTo(result, 0);
return result;
}

#endregion

#region FileStream helpers

public static long SeekTo(this FileStream stream, long offset)
{
return stream.Seek(offset, SeekOrigin.Begin);
}

public static long SeekRelative(this Stream stream, long offset)
{
// Returns the offset passed in, not the new stream position.
stream.Seek(offset, SeekOrigin.Current);
return offset;
}

#endregion

#region IList extensions

public static List<T> GetRange2<T>(this IList<T> list, int startIndex, int endIndex)
{
// For a ListWrapper, only a start of 0 with an end of at least 1 yields items, and then the whole
// list is copied; any other range gives an empty list.
if(list is ListWrapper<T>)
{
if(startIndex == 0 && endIndex >= 1)
return new List<T>(list);
return new List<T>();
}
// Any other IList that is not a List<T> fails this cast with InvalidCastException.
return ((List<T>)list).GetRange(startIndex, endIndex - startIndex);
}

public static void AddRange<T>(this IList<T> list, IEnumerable<T> other)
{
((List<T>)list).AddRange(other);
}

public static void InsertRange<T>(this IList<T> list, int index, IList<T> values)
{
// Inserting from the last value backwards at a fixed index keeps the original order: [a, b] at
// index 2 places b, then a before it.
for(int i = values.Count - 1; i >= 0; --i)
{
list.Insert(index, values[i]);
}
}

public static void InsertItem<T>(this IList<T> list, int index, T value)
{
list.Insert(index, value);
}

public static T TakeAt<T>(this IList<T> list, int index)
{
T item = list[index];
list.RemoveAt(index);
return item;
}

public static bool RemoveIn<T>(this IList<T> list, ICollection<T> other)
{
return KeepMatching(list, other, false);
}

public static bool RetainIn<T>(this IList<T> list, ICollection<T> other)
{
return KeepMatching(list, other, true);
}

/// <summary>
/// Compacts in place. Items whose presence in other equals keepContained are shifted to the front,
/// and the tail is then removed from the end so no shifting happens. For [1,2,3,4] with other {2,4}
/// and keepContained false, kept becomes 2, giving [1,3]. Returns true only if something was
/// removed.
/// </summary>
private static bool KeepMatching<T>(IList<T> list, ICollection<T> other, bool keepContained)
{
bool changed = false;
int kept = 0;
for (int i = 0; i < list.Count; i++)
{
if (other.Contains(list[i]) == keepContained)
{
list[kept++] = list[i];
}
}
if (kept != list.Count)
{
changed = true;
for (int i = list.Count - 1; i >= kept; i--)
{
list.RemoveAt(i);
}
}
return changed;
}

#endregion

#region ICollection extensions

public static void AddAll<T>(this ICollection<T> list, IEnumerable<T> elements)
{
foreach (T element in elements)
{
list.Add(element);
}
}

/// <summary>
/// Remove drops one occurrence per call, so the inner loop repeats until none remain, which removes
/// every duplicate.
/// </summary>
public static bool RemoveAllOf<T>(this ICollection<T> collection, ICollection<T> other)
{
bool changed = false;
foreach (T element in other)
{
bool removed;
do
{
removed = collection.Remove(element);
changed |= removed;
} while (removed);
}
return changed;
}

public static bool RemoveNotIn<T>(this ICollection<T> collection, ICollection<T> other)
{
// Items are collected first because removing from collection while enumerating it would invalidate
// the enumerator.
IList<T> toRemove = new List<T>();
foreach (T element in collection)
{
if (!other.Contains(element))
{
toRemove.Add(element);
}
}
return RemoveAllOf(collection, toRemove);
}

#endregion

#region SortedSet extensions

/// <summary>
/// Removes and returns the first (lowest)
/// element of the sorted set
/// </summary>
public static T PopMin<T>(this SortedSet<T> set)
{
// Enumerable.First throws InvalidOperationException on an empty set.
T item = System.Linq.Enumerable.First(set);
set.Remove(item);
return item;
}

#endregion

#region ICollection

public static bool IsEmpty<T1, T2>(this ICollection<KeyValuePair<T1, T2>> c)
{
return c.Count == 0;
}

public static bool IsEmpty2<T>(this ICollection<T> c)
{
return c.Count == 0;
}

public static bool IsEmpty<T>(this Stack<T> c)
{
return c.Count == 0;
}

#endregion

#region StringBuilder

/// <summary>
/// Sets the character at the specified position of the StringBuilder.
/// </summary>
/// <param name="sb">The StringBuilder instance being changed</param>
/// <param name="index">The position of the character</param>
/// <param name="value">The character to set</param>
public static void SetCharAt(this System.Text.StringBuilder sb, int index, char value)
{
sb[index] = value;
}

#endregion

#region Random

public static float NextSingle(this Random random)
{
double mantissa = random.NextDouble();
// Random.Next excludes its upper bound, so the exponent spans 2^-126 to 2^127. NextDouble is in
// [0, 1), so the result can be zero.
double exponent = Math.Pow(2.0, random.Next(-126, 128));
return (float)(mantissa * exponent);
}

public static bool NextBool(this Random rd)
{
// Only values above 0.5 count as true, so exactly 0.5 gives false.
return rd.NextDouble() > 0.5;
}

#endregion

#region IDictionary extension

public static void CopyEntries<TKey, TValue>(this IDictionary<TKey, TValue> target, IDictionary<TKey, TValue> source)
{
foreach (KeyValuePair<TKey, TValue> entry in source)
{
// Indexer assignment overwrites existing keys with the source's values.
target[entry.Key] = entry.Value;
}
}

public static TValue TakeValue<TKey, TValue>(this IDictionary<TKey, TValue> d, TKey key)
{
// A missing key leaves val as default(TValue), and Remove is then a no-op.
TValue val;
d.TryGetValue(key, out val);
d.Remove(key);
return val;
}

public static TValue GetValueOrDefault<TKey, TValue>(this IDictionary<TKey, TValue> d, TKey key)
{
TValue val = default(TValue);
// A null key is skipped, because TryGetValue on a Dictionary throws for null keys; the default
// value is returned instead.
if (key != null)
d.TryGetValue(key, out val);
return val;
}
public static object GetValueOrNull(this System.Collections.IDictionary d, object key)
{
object val = null;
if (key != null)
{
val = d[key];
}
return val;
}

public static void SetValueIfNotNull(this System.Collections.IDictionary d, object key, object value)
{
if (key != null)
{
d[key] = value;
}
}

public static bool ContainsKeyOf<TKey, TValue>(this IDictionary<TKey, TValue> dictionary, TKey key)
{
return dictionary.ContainsKey(key);
}
#endregion

#region Stack<T> extension

public static Stack<T> CopyStack<T>(this Stack<T> original)
{
// Enumerating a Stack yields the top first, so one copy reverses the order and the second restores
// it, leaving the copy's top equal to the original's.
return new Stack<T>(new Stack<T>(original));
}

#endregion

#region IByteBuffer

public static void WriteBytes(this IByteBuffer converter, byte[] buffer)
{
converter.ewf(buffer, 0, buffer.Length);
}

public static void WriteBytes(this IByteBuffer converter, byte[] buffer, int offset, int length)
{
converter.ewf(buffer, offset, length);
}

public static byte[] ToByteArray(this IByteBuffer converter)
{
// The buffer is sized from ewg before ewf fills it from index 0.
byte[] buffer = new byte[converter.ewg()];
converter.ewf(buffer, 0);
return buffer;
}

public static byte[] WriteThenExtract(this IByteBuffer converter, byte[] buffer)
{
converter.WriteBytes(buffer);
return converter.ToByteArray();
}

#endregion

#region FileSystemInfo

public static bool Exists(this FileInfo fileInfo)
{
return fileInfo.Exists;
}

#endregion

#region LinkedList

public static T PopFirst<T>(this LinkedList<T> linkedList)
{
// First is null on an empty list, so this throws NullReferenceException there.
T o = linkedList.First.Value;
linkedList.RemoveFirst();
return o;
}

public static void WriteFrom(this IByteBuffer converter, byte[] buffer, int offset, int length)
{
converter.ewf(buffer, offset, length);
}

#endregion

#region Assembly

public static System.Attribute GetAttribute(this System.Reflection.Assembly assembly, Type type)
{
object[] attributes = assembly.GetCustomAttributes(type, false);
// Only the first attribute of the given type is returned. Inherited attributes are not searched,
// and finding none gives null.
if (attributes.Length >= 1 && attributes[0] is System.Attribute)
{
return attributes[0] as System.Attribute;
}
return null;
}

#endregion

#region Type

public static System.Reflection.Assembly GetAssembly(this System.Type type)
{
return type.Assembly;
}

#endregion
}
