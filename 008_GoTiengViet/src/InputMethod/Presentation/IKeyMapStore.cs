/*
 * Named key maps, each from char to key function; KeyMapRepository keeps them in KieuGo.ini in the
 * user folder.
 */
namespace InputMethod.Presentation
{
    using System.Collections.Generic;

    public interface IKeyMapStore
    {
        string[] GetKeyMapNames();

        Dictionary<char, A.KeyFunctionValue> GetKeyMap(string name);

        void SaveKeyMaps(Dictionary<string, Dictionary<char, A.KeyFunctionValue>> keyMaps);

        IEnumerable<string> GetCustomKeyMapNames();
    }
}
