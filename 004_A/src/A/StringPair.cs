/*
 * Key/value pair whose key is fixed at construction while its value stays writable.
 */
namespace A
{
using GoTiengViet.Core;

public sealed class StringPair
{
    public readonly string Key;
    public string Value;

    public StringPair(string key, string value)
    {
        this.Key = key;
        this.Value = value;
    }
}
}
