/*
 * Single-method contract for anything that can hand back a string when asked.
 */
namespace A
{
public interface ITextProvider
{
    string GetText();
}
}
