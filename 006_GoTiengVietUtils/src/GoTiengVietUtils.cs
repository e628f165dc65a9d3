/*
 * Loads and saves input-method key maps and formats one as text. GetKeyMappingStorage pairs the
 * KieuGo default subtree with a custom tree read from the given path, just as BangMa builds its
 * code-table storage. SaveInputMethods writes a tree back through the same shared reader.
 */
using System.Collections.Generic;
using System.Text;
using MineLor;
using GoTiengViet.Core;
using A;

namespace GoTiengViet.Utils
{
    public static class GoTiengVietUtils
    {
        public const string DefaultInputMethod = "Telex 2";

        static readonly SettingTreeReader treeReader = new SettingTreeReader(SettingTreeReader.SettingFile.InputMethods);

        public static EditableKeyMappingStorage GetKeyMappingStorage(string path)
        {
            EditableKeyMappingStorage keyMappingStorage = new EditableKeyMappingStorage();
            keyMappingStorage.DefaultSettingTree = treeReader.GetNode(CP.KieuGo);
            keyMappingStorage.CustomSettingTree = treeReader.GetSettingTree(path);
            return keyMappingStorage;
        }

        public static string ToString(Dictionary<char, KeyFunctionValue> inputMethod)
        {
            var result = new StringBuilder();
            int count = inputMethod.Count;
            int k = 0;
            foreach (var kvp in inputMethod)
            {
                result.AppendFormat("{0}\t{1}", kvp.Key, kvp.Value);
                k++;
                // Entries are joined with line breaks but none follows the last one; for example,
                // three entries give three tab-separated lines with two line breaks.
                if (k < count)
                    result.AppendLine();
            }
            return result.ToString();
        }

        public static void SaveInputMethods(string path, Node settingTree)
        {
            treeReader.Write(settingTree, path, false);
        }
    }
}
