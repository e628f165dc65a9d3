/*
 * Contract for an object that loads a WordDictionary from an untyped source, saves it to an
 * untyped target, and reports whether it is loaded.
 */
namespace A
{
public interface IDictionaryHost
{
    bool IsLoaded();
    void Load(object source);
    void Save(object target);

    WordDictionary Dictionary { get; }
}
}
