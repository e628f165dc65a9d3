namespace GoTiengViet.Core
{
using A;

/// <summary>
/// Loads the compound-word dictionary once for all its users; the last user removed unloads it.
/// </summary>
public interface DictionaryLoader
{
    WordDictionary Dictionary { get; }

    /// <summary>
    /// True when the dictionary is, or could be, loaded.
    /// </summary>
    bool LoadDictionary();

    void AddUser(object client);

    void RemoveUser(object client);
}
}
