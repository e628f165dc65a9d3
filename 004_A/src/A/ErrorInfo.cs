/*
 * Pairs an exception with a text prefix. ToString joins them with no separator, and a null or
 * empty prefix gives the exception text alone.
 */
namespace A
{
using System;

public sealed class ErrorInfo
{
    public readonly Exception Error;
    public readonly string Prefix;

    public ErrorInfo(Exception error, string prefix)
    {
        this.Error = error;
        Prefix = prefix;
    }

    public override string ToString()
    {
        if (string.IsNullOrEmpty(Prefix)) {
            return Error.ToString();
        }
        return Prefix + Error.ToString();
    }
}
}
