/*
 * Growable char array with a separate logical length: callers reserve room, then write characters
 * by index into the array that GetBuffer returns.
 */
using System;

internal sealed class CharBuffer
{
  /// <summary>
  /// Step by which the array grows; it is 2048 when no positive size is given.
  /// </summary>
  private int growth;
  private char[] buffer;
  private int length;

  public CharBuffer(int initialCapacity)
  {
    if (initialCapacity > 0)
    {
      growth = initialCapacity;
    }
    else
    {
      growth = 2048;
    }
    buffer = new char[growth];
    length = 0;
  }
  
  /// <summary>
  /// The given array is adopted without copying and counted as full, so the next Reserve grows it.
  /// </summary>
  public CharBuffer(char[] initialBuffer)
  {
    growth = 2048;
    buffer = initialBuffer;
    length = initialBuffer.Length;
  }
  
  public CharBuffer(char[] initialBuffer, int resizeThreshold)
  {
    if (resizeThreshold > 0)
    {
      growth = resizeThreshold;
    }
    else
    {
      growth = 2048;
    }
    buffer = initialBuffer;
    length = initialBuffer.Length;
  }

  /// <summary>
  /// Clones the array so the two buffers do not share storage.
  /// </summary>
  public CharBuffer(CharBuffer other)
  {
    buffer = (char[])other.buffer.Clone();
    growth = other.growth;
    length = other.length;
  }

  public void Clear()
  {
    length = 0;
  }

  public char[] GetBuffer()
  {
    return buffer;
  }

  public int GetLength()
  {
    return length;
  }

  public int GetCapacity()
  {
    return buffer.Length;
  }

  public void SetCharAt(int i, char c)
  {
    buffer[i] = c;
  }

  public char CharAt(int i)
  {
    return buffer[i];
  }

  /// <summary>
  /// Returns the old length as the start of the reserved span and grows by one step, or by as many
  /// steps as needed, when the new length would reach capacity. For example, with capacity 2048,
  /// growth 2048 and length 2000, Reserve(48) grows the array to 4096 and returns 2000.
  /// </summary>
  public int Reserve(int len)
  {
    int start = length;
    int capacity = buffer.Length;
    if (length + len >= capacity)
    {
      int newCapacity = capacity + growth;
      while (newCapacity <= length + len)
      {
        newCapacity += growth;
      }
      var newBuffer = new char[newCapacity];
      Array.Copy(buffer, 0, newBuffer, 0, capacity);
      buffer = newBuffer;
    }
    length += len;
    return start;
  }

  /// <summary>
  /// Replaces the array with one of exactly length, so any array obtained earlier from GetBuffer is
  /// no longer the live one.
  /// </summary>
  public void TrimExcess()
  {
    if (length < buffer.Length)
    {
      var newBuffer = new char[length];
      Array.Copy(buffer, 0, newBuffer, 0, length);
      buffer = newBuffer;
    }
  }
}
