/*
 * Reports whether an exception is either IndexOutOfRangeException or ArgumentOutOfRangeException.
 */
using System;

internal sealed class ExceptionClassifier
{
    public static bool IsRangeException(Exception e)
    {
        return e is IndexOutOfRangeException || e is ArgumentOutOfRangeException;
    }
}
