/*
 * Builds code-table storage from the setting reader and inverts a table's char-to-text map so that
 * encoded text can be decoded. GetBangMaStorage pairs the default subtree named by the CP.BangMa
 * resource with a tree read from the custom config path. When two characters share one encoded
 * string, each GetDecodingMap keeps the first one met while enumerating and skips the rest, so
 * duplicates never throw.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MineLor;
using GoTiengViet.Core;

namespace GoTiengViet.Utils
{
    public static class BangMa
    {
        public const string Unicode = "Unicode";

        static readonly SettingTreeReader stReader = new SettingTreeReader(SettingTreeReader.SettingFile.BangMa);

        public static BangMaMutable GetBangMaStorage(string customConfig)
        {
            BangMaMutable result = new BangMaMutable();
            result.DefaultSettingTree = stReader.GetNode(CP.BangMa);
            result.CustomSettingTree = stReader.GetSettingTree(customConfig);
            return result;
        }

        public static Dictionary<string, string> GetDecodingMap(Dictionary<char, string> codeMap)
        {
            Dictionary<string, string> decodingMap = new Dictionary<string, string>(codeMap.Count);
            foreach (char c in codeMap.Keys)
                if (!decodingMap.ContainsKey(codeMap[c]))
                    decodingMap.Add(codeMap[c], c.ToString());
            return decodingMap;
        }

        public static Dictionary<string, string> GetDecodingMap(Dictionary<char, string> codeMap, Dictionary<char, string> destCodeMap)
        {
            Dictionary<string, string> decodingMap = new Dictionary<string, string>(codeMap.Count);
            foreach (char c in codeMap.Keys)
                if (!decodingMap.ContainsKey(codeMap[c]) && destCodeMap.ContainsKey(c))
                    decodingMap.Add(codeMap[c], destCodeMap[c]);
            return decodingMap;
        }
    }
}
