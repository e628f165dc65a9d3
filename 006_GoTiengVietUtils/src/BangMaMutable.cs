/*
 * Holds two setting trees of code tables, a default one and a custom one, and answers name lists
 * and char-to-text maps from them. The default name list always starts with Unicode, which has no
 * table of its own. GetCodeMapList merges the default and custom names and sorts them. A lookup by
 * name tries the default tree first and falls back to the custom tree, so a custom table that
 * shares a default table's name is hidden by it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MineLor;
using GoTiengViet.Core;
using A;

namespace GoTiengViet.Utils
{
    public sealed class BangMaMutable
    {
        Node _defaultSetting, _customSetting;

        /// <summary>
        /// Gets or sets the default setting tree
        /// </summary>
        public Node DefaultSettingTree
        {
            get { return _defaultSetting; }
            set { _defaultSetting = value; }
        }

        public Node CustomSettingTree
        {
            get { return _customSetting; }
            set { _customSetting = value; }
        }
        public string[] GetCodeMapList()
        {
            List<string> result = new List<string>();
            result.AddRange(GetDefaultCodeMapList());
            result.AddRange(GetCustomCodeMapList());
            // Duplicates are kept, so a name present in both trees appears twice in the sorted
            // result.
            result.Sort();
            return result.ToArray();
        }

        public string[] GetDefaultCodeMapList()
        {
            List<string> result = new List<string>();
            result.Add(BangMa.Unicode);
            if (this._defaultSetting != null)
                result.AddRange(this._defaultSetting.NodeNames());
            return result.ToArray();
        }

        public string[] GetCustomCodeMapList()
        {
            if (this._customSetting != null)
                return this._customSetting.NodeNames();
            return new string[0];
        }

        public Dictionary<char, string> GetBangMa(string codeMap)
        {
            return GetBangMaImpl(_defaultSetting, codeMap) ?? GetBangMaImpl(_customSetting, codeMap);
        }

        private static Dictionary<char, string> GetBangMaImpl(Node source, string codeMap)
        {
            if (source != null)
            {
                var tree = source.GetNode(codeMap);
                if (tree != null)
                    return GetBangMaImpl(tree.Settings);
            }
            return null;
        }

        private static Dictionary<char, string> GetBangMaImpl(SettingCollection source)
        {
            Dictionary<char, string> result = new Dictionary<char, string>(source.Count);
            foreach (var line in source)
                result.Add(line.Name[0], (string)line.Value);
            return result;
        }

        public bool IsUnicode(string codeMap)
        {
            // For a name that no tree holds, GetBangMa returns null and CodeMapText.ContainsUnicode then receives
            // null.
            return codeMap == BangMa.Unicode || CodeMapText.ContainsUnicode(GetBangMa(codeMap));
        }
    }
}
