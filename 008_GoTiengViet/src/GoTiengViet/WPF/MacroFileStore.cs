/*
 * Keeps shorthand rules in a tab-separated text file inside the folder the provider gives.
 * GetMacros reads each line, splits it at the first tab into a rule and drops lines that don't
 * parse. SetMacros writes each rule back as one line, creating the folder first. Both methods
 * resolve the path on every call, so a changed provider folder takes effect at once.
 */
using System;
using System.Linq;
using System.Security;
using A;
using InputMethod.Presentation;
using VietnameseInput;

namespace GoTiengViet.WPF
{
    public sealed class MacroFileStore : IMacroStore {

        private readonly IFolderProvider folderProvider;

        public MacroFileStore(IFolderProvider folderProvider) {
            this.folderProvider = folderProvider;
        }

        private string GetFilePath() {
            return System.IO.Path.Combine(folderProvider.Folder, "GoTat.txt");
        }

        public ReplaceRule[] GetMacros()
        {
            string path = GetFilePath();
            if (System.IO.File.Exists(path)) {
                string[] lines = System.IO.File.ReadAllLines(path);
                var parsedMacros = lines.Select(ParseLine).ToArray();
                System.Collections.Generic.List<ReplaceRule> macros = new System.Collections.Generic.List<ReplaceRule>();
                foreach (var parsedMacro in parsedMacros)
                {
                    if (parsedMacro != null)
                    {
                        macros.Add(parsedMacro);
                    }
                }
                return macros.ToArray();
            }
            else {
                return new ReplaceRule[0];
            }
        }

        static ReplaceRule ParseLine(string line)
        {
            int index = line.IndexOf('\t');
            // index > 0 requires a non-empty left part: "ab\tcd" gives (ab, cd), while "\tcd" or a
            // line with no tab gives null. Any further tabs stay in the right part.
            if (index > 0) {
                return new ReplaceRule(line.Remove(index), line.Substring(index + 1));
            }
            else {
                return null;
            }
        }

        public void SetMacros(ReplaceRule[] macros) {
            string[] lines = macros.Select(o => string.Format("{0}\t{1}", o.Replace, o.By)).ToArray();

            string path = GetFilePath();
			string directoryName = System.IO.Path.GetDirectoryName(path);
            // Access and security errors are swallowed, so a failed save leaves the old file in
            // place and the caller is not told.
            try
            {
				if (System.IO.Directory.Exists(directoryName) == false)
				{
					System.IO.Directory.CreateDirectory(directoryName);
				}
                System.IO.File.WriteAllLines(path, lines);
            }
            catch (UnauthorizedAccessException)
            { }
			catch (SecurityException)
			{ }
        }
    }
}
