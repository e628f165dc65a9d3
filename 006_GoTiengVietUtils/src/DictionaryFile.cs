/*
 * Loads syllable-building rules from a setting tree into a SyllableRules object. Read() takes the
 * GhepVan subtree from the CacPhuongAnGhepVan settings file, and Read(Node) pulls three string
 * tables and two index tables from it. A string table is read from a Count key plus keys numbered
 * from 0. The index tables take one row per entry of CacPAD and CacNA, so those two must be read
 * first.
 */
using System;
using MineLor;
using GoTiengViet.Core;
using A;

namespace GoTiengViet.Utils
{
    public static class DictionaryFile
    {
        public static SyllableRules Read()
        {
            SettingTreeReader treeReader = new SettingTreeReader(SettingTreeReader.SettingFile.CacPhuongAnGhepVan);
            Node file = treeReader.GetNode(CP.GhepVan);
            return Read(file);
        }

        public static SyllableRules Read(Node file)
        {
            string[][] CacPAD = GetData(file, "CacPAD");
            string[][] CacNA = GetData(file, "CacNA");
            string[][] CacPAC = GetData(file, "CacPAC");
            int[][] PAD_NA = GetData(file, "PAD_NA", CacPAD.Length);
            int[][] NA_PAC = GetData(file, "NA_PAC", CacNA.Length);
            return new SyllableRules(CacPAD, CacNA, CacPAC, PAD_NA, NA_PAC);
        }

        private static string[][] GetData(Node file, string section)
        {
            int count = int.Parse(file.GetValue<string>(section + ".Count"));
            var result = new string[count][];
            for (int i = 0; i < count; i++)
            {
                // Each row is split on single spaces, so two spaces in a row give an empty string
                // entry.
                result[i] = file.GetValue<string>(section + "." + i).Split(new char[] { ' ' });
            }
            return result;
        }

        private static int[][] GetData(Node file, string section, int count)
        {
            var result = new int[count][];
            for (int i = 0; i < count; i++)
            {
                string s = file.GetValue<string>(section + "." + i);
                // An empty value gives an empty row; any other value must be space-separated
                // integers, or int.Parse throws FormatException.
                if (s.Length == 0)
                    result[i] = new int[0];
                else
                {
                    string[] indexTexts = s.Split(new char[] { ' ' });
                    var rowIndexes = new int[indexTexts.Length];
                    for (int j = 0; j < rowIndexes.Length; j++)
                        rowIndexes[j] = int.Parse(indexTexts[j]);
                    result[i] = rowIndexes;
                }
            }
            return result;
        }
    }
}
