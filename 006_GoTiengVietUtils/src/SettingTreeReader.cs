using System.IO;
using MineLor;

namespace GoTiengViet.Utils
{
    /// <summary>
    /// Reads the settings that ship in the Data folder of the program, one INI file per
    /// SettingFile, and the user's own files; names and values are case-sensitive.
    /// </summary>
    public sealed class SettingTreeReader
    {
        public enum SettingFile
        {
            BangMa,
            CacPhuongAnGhepVan,
            InputMethods
        }

        readonly IniFile ini = new IniFile(IniFile.LoadOptions.SkipComments | IniFile.LoadOptions.SkipBlankLines |
            IniFile.LoadOptions.SkipBareLines | IniFile.LoadOptions.SectionDot | IniFile.LoadOptions.CaseSensitive);
        // The user's files hold one section per table or key map, whose names may have dots.
        readonly IniFile userIni = new IniFile(IniFile.LoadOptions.SkipComments | IniFile.LoadOptions.SkipBlankLines |
            IniFile.LoadOptions.SkipBareLines | IniFile.LoadOptions.CaseSensitive);
        readonly string path;
        Node tree;

        public SettingTreeReader(SettingFile file)
        {
            path = Path.Combine(AppPath.GetDirectory(), "Data", file + ".ini");
        }

        public Node GetNode(string name)
        {
            if (tree == null)
                tree = ini.Load(path);
            return tree.GetNode(name);
        }

        /// <summary>
        /// A null path or a missing file gives null.
        /// </summary>
        public Node GetSettingTree(string path)
        {
            return userIni.Load(path);
        }

        public void Write(Node tree, string path, bool standAlone)
        {
            ini.Save(tree, path, standAlone);
        }
    }
}
