/*
 * Pairs a Replace string with a By string. IsValid requires both to be non-empty, and Clone
 * returns a new rule holding the same two strings.
 */
namespace A
{
public sealed class ReplaceRule
{
    public ReplaceRule()
    {
    }

    public ReplaceRule(string replaceText, string value)
    {
        Replace = replaceText;
        By = value;
    }

    public bool IsValid()
    {
        return !string.IsNullOrEmpty(Replace) && !string.IsNullOrEmpty(By);
    }

    public ReplaceRule Clone()
    {
        return new ReplaceRule(Replace, By);
    }

    string replace;
    public string Replace
    {
        get { return replace; }
        set { replace = value; }
    }

    string by;
    public string By
    {
        get { return by; }
        set { by = value; }
    }
}
}
