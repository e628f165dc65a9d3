using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace MineLor
{
	/// <summary>
	/// Initialization file.
	/// Allow save and load data from file by string format.
	/// </summary>
	public sealed class IniFile
	{
		#region FIELDS
		public const char SEC_OPEN = '[';
		public const char SEC_CLOSE = ']';
		public const char EQU_SIGN = '=';
		public const char SEC_SEP = '.';
		public const char COMMENT = ';';
		public const char SPLIT = '&';

		private static IniFile sharedInstance;

		public Encoding Encoding;
		public LoadOptions Options = LoadOptions.SkipBlankLines;
		public char CommentSign = COMMENT;
		public char EqualSign = EQU_SIGN;
		public char SectionClose = SEC_CLOSE;
		public char SectionOpen = SEC_OPEN;
		public char SectionSeparator = SEC_SEP;
		public char SplitSign = SPLIT;
		#endregion

		public IniFile()
		{
		}

		public IniFile(LoadOptions options)
		{
			Options = options;
		}

		#region PROPERTIES
		/// <summary>
		/// Lazy shared instance with no lock; two threads may each create one on first use.
		/// </summary>
		public static IniFile Instance
		{
			get
			{
				if (sharedInstance == null)
				{
					sharedInstance = new IniFile();
				}
				return sharedInstance;
			}
		}
		#endregion
		/// <summary>
		/// Flag option loading from file
		/// </summary>
		[Flags]
		public enum LoadOptions {
			/// <summary>
			/// Default load option
			/// </summary>
			None = 0, 
			/// <summary>
			/// Skip comment lines
			/// </summary>
			SkipComments = 1, 
			/// <summary>
			/// Skip blank lines
			/// </summary>
			SkipBlankLines = 2, 
			/// <summary>
			/// Use section dot
			/// </summary>
			SectionDot = 4, 
			/// <summary>
			/// Split setting names joined by the split sign, all sharing one value
			/// </summary>
			SplitNames = 8, 
			/// <summary>
			/// Skip lines that have no setting value
			/// </summary>
			SkipBareLines = 16, 
			/// <summary>
			/// Ignore everything after comment in a setting line
			/// </summary>
			StripInlineComments = 32, 
			/// <summary>
			/// Trim field before equal sign
			/// </summary>
			TrimNames = 64, 
			/// <summary>
			/// Trim field after equal sign
			/// </summary>
			TrimValues = 128, 
			/// <summary>
			/// Match setting names case sensitively
			/// </summary>
			CaseSensitive = 256 
		};

		private string[] FileLines(string path)
		{
			if (Encoding == null)
			{
				return File.ReadAllLines(path);
			}
			return File.ReadAllLines(path, Encoding);
		}

		#region LOAD

		/// <summary>
		/// Load node from a ini file.
		/// </summary>
		/// <param name="path"></param>
		/// <returns></returns>
		public Node Load(string path)
		{
			if (path != null)
			{
				if (File.Exists(path))
				{
					return Load(path, Path.GetFileNameWithoutExtension(path));
				}
			}
			return null;
		}

		/// <summary>
		/// Parse a ini file and give a node named one's want.
		/// </summary>
		/// <param name="path"></param>
		/// <param name="name"></param>
		/// <returns></returns>
		public Node Load(string path, string name)
		{
			return Parse(FileLines(path), name);
		}

		/// <summary>
		/// Parse a ini string.
		/// </summary>
		/// <param name="ini"></param>
		/// <returns></returns>
		public Node Parse(string ini)
		{
			return Parse(ini.SplitLines(), null);
		}
		public Node Parse(string ini, string name)
		{
			return Parse(ini.SplitLines(), name);
		}

		/// <summary>
		/// Parse ini lines into an unnamed node.
		/// </summary>
		/// <param name="lines"></param>
		/// <returns></returns>
		public Node Parse(string[] lines)
		{
			return Parse(lines, null);
		}

		/// <summary>
		/// Parse a ini file and give a node named one's want.
		/// </summary>
		/// <param name="lines"></param>
		/// <param name="name"></param>
		/// <returns></returns>
		public Node Parse(string[] lines, string name)
		{
			Node node = new Node();
			node.Name = name;
			// The last valid index, so the loops run while i <= count; an empty array gives -1 and
			// nothing is read.
			int count = lines.Length - 1;
			int lineIndex = 0;
			// Settings placed before the first section line belong to the root node itself;
			// lineIndex is left on the last line consumed.
			ParseContent(node, lines, count, ref lineIndex);  // Load node's content

			for (int i = 0; i <= count; i++)
			{
				string line = lines[i].Trim();
				if (line.Length == 0)
				{
					// ignore space line
					continue;
				}
				if (line[0] == SectionOpen)
				{
					int secEnd = line.IndexOf(SectionClose);
					if (secEnd >= 0)
					{
						// Turn section string into node
						string sectionName = line.Substring(1, secEnd - 1);

						Node child = null;
						try
						{
							if ((Options & LoadOptions.SectionDot) != 0)
							{
								// With SectionDot on, "[a.b]" is placed as child b under a,
								// reusing a when it already exists.
								child = node.Nodes.GetOrAddPath(sectionName.Split(SectionSeparator));
							}
							else
							{
								child = node.Nodes.GetOrAdd(sectionName);
							}
						}
						catch (IOException)
						{
							// Catches only IOException, which the section lookups shown never
							// throw; an empty path part still reaches GetOrAdd as an empty name.
							continue;
						}
						// Content starts on the line after the section header; ParseContent
						// leaves i on the last line it consumed.
						i++;
						ParseContent(child, lines, count, ref i);  // Load node file content
					}
				}
			}

			return node;
		}
		#endregion

		#region LOAD_USING_NAME
		public string[] LoadSectionNames(string path)
		{
			return GetSectionNames(FileLines(path));
		}

		public string[] ParseSectionNames(string ini)
		{
			return GetSectionNames(ini.SplitLines());
		}

		public string[] GetSectionNames(string[] lines)
		{
			int count = lines.Length - 1;
			List<string> sectionNames = new List<string>();
			for (int i = 0; i <= count; i++)
			{
				string line = lines[i].Trim();
				if (line.Length == 0)
				{
					// ignore space line
					continue;
				}
				if (line[0] == SectionOpen)
				{
					int secEnd = line.IndexOf(SectionClose);
					if (secEnd >= 0)
					{
						// add section name into collection
						sectionNames.Add(line.Substring(1, secEnd - 1));
					}
				}
			}
			return sectionNames.ToArray();
		}

		public Node LoadNode(string path, string name)
		{
			return FindNode(FileLines(path), name);
		}

		public Node ParseNode(string ini, string name)
		{
			return FindNode(ini.SplitLines(), name);
		}

		public Node FindNode(string[] lines, string name)
		{
			int count = lines.Length - 1;

			Node node;
			for (int i = 0; i <= count; i++)
			{
				string line = lines[i].Trim();
				if (line.Length == 0)
				{			
					continue;
				}
				if (line[0] == SectionOpen)
				{
					int secEnd = line.IndexOf(SectionClose);
					if (secEnd >= 0)
					{
						string sectionName = line.Substring(1, secEnd - 1);
						// if name is same give create node and give back
						if (string.Compare(sectionName, name, StringComparison.CurrentCultureIgnoreCase) == 0)
						{
							node = new Node();
							if ((Options & LoadOptions.CaseSensitive) != 0)
							{
								node.Settings.Comparison = StringComparison.CurrentCulture;
							}
							node.Name = sectionName;
						
							i++;		// move pointer to next line
							ParseContent(node, lines, count, ref i);  // Load node file content

							return node;
						}
					}
				}
			}
			// nothing appropriate found
			return null;
		}

		public Node ParseNode(string ini, int index)
		{
			return FindNode(ini.SplitLines(), index);
		}

		public Node FindNode(string[] lines, int index)
		{
			// Seek and find node
			int found = 0;
			int count = lines.Length - 1;
			for (int i = 0; i <= count; i++)
			{
				string line = lines[i].Trim();
				if (line.Length == 0)
				{
					// ignore space line
					continue;
				}
				if (line[0] == SectionOpen)
				{
					int secEnd = line.IndexOf(SectionClose);
					if (secEnd >= 0)
					{
						// if index is match give create node and give back
						if (index == found)
						{
							string sectionName = line.Substring(1, secEnd - 1);
							Node node = new Node();
							if ((Options & LoadOptions.CaseSensitive) != 0)
							{
								node.Settings.Comparison = StringComparison.CurrentCulture;
							}
							node.Name = sectionName;

							i++;		// move pointer to next line
							ParseContent(node, lines, count, ref i);  // Load node file content
							return node;
						}

						// look else where
						found++;
					}
				}
			}
			// nothing appropriate found
			return null;
		}
		#endregion

		#region FILE_PARSING
		/// <summary>
		/// Reads settings from start up to end inclusive and stops early at a line that starts with
		/// the section open sign and holds a close sign. Lines here are not trimmed, so an indented
		/// section line is read as a setting.
		/// </summary>
		private void ParseContent(Node node, string[] lines, int end, ref int start)
		{
			//Parse start from 'start' position to end or | meet another node |.
			if ((Options & LoadOptions.CaseSensitive) != 0) {
				node.Settings.Comparison = StringComparison.CurrentCulture;
			}
			while (start <= end)
			{
				string line = lines[start];
				if (line.Length == 0)
				{
					if ((Options & LoadOptions.SkipBlankLines) == 0)
					{
						//add blank line item to node setting content
						node.Settings.Add(new Setting { Name = line });
					}
					//move find bar
					start = start + 1;
					continue;
				}

				// if found another node -> stop and return
				if (line[0] == SectionOpen && line.Contains(SectionClose.ToString()))
				{
					// Steps back one line so the caller's own i++ in its for loop lands on the
					// section line and opens that section next.
					start = start - 1;
					break;
				}

				if (line[0] == CommentSign)
				{
					// comment line
					if ((Options & LoadOptions.SkipComments) == 0)
					{
						// add comment item to node setting content
						Setting item = new Setting { Name = line.Substring(1), IsComment = true };
						node.Settings.Add(item);
					}

					//move find bar
					start = start + 1;
					continue;
				}

				int equalIndex = line.IndexOf(EqualSign);
				// A line that starts with the equal sign has no name and falls through to the bare
				// line branch below.
				if (equalIndex > 0)
				{
					// has equal sign
					string name = line.Substring(0, equalIndex); // Setting name
					if ((Options & LoadOptions.TrimNames) != 0)
					{
						name = line.Substring(0, equalIndex).Trim();
					}
					string rest = line.Substring(equalIndex + 1);
					if ((Options & LoadOptions.TrimValues) != 0)
					{
						rest = rest.Trim();
					}

					if ((Options & LoadOptions.StripInlineComments) != 0)
					{
						int commentPos = rest.IndexOf(CommentSign);
						// A comment sign in the first position of the value is kept, so a value
						// such as ";x" survives stripping.
						if (commentPos > 0)
						{
							// Stripping runs after value trimming, so the space before the comment
							// sign stays in the value unless it is trimmed again.
							rest = rest.Remove(commentPos);
						}
					}
					// find if contain ampersand

					// if using many setting name for one value
					// example: name1&name2&name3
					if ((Options & LoadOptions.SplitNames) != 0)
					{
						// split. seperate and add
						foreach (string settingName in name.Split(SplitSign)) {
							// Every name in the list gets the same value string; a duplicate name
							// among them throws from AddUnique.
							node.Settings.AddUnique(new Setting() { Name = settingName, Value = rest });
						}
					}
					else
					{
						// add ready
						node.Settings.AddUnique(new Setting() { Name = name, Value = rest });
					}
				}
				else if ((Options & LoadOptions.SkipBareLines) == 0)
				{
					// bare value line
					// add bare value item to node setting content
					node.Settings.Add(new Setting { Name = line });
				}

				//move find bar
				start = start + 1;
			}
			// bigger than end is mean nothings remain
			if (start > end) start = end;
		}
		#endregion

		#region FILE_SAVING
		public string ToIniString(Node node, bool standAlone)
		{
			StringBuilder sb = new StringBuilder();
			string title = node.Name;
			// A stand-alone node is written with its own header; otherwise only its children are
			// written and the node's own settings are dropped.
			if (standAlone && !string.IsNullOrEmpty(title))
			{
				// save() serve one node
				NodeToString(sb, node, null);
			}
			else
			{
				// save() serve nodes
				foreach (Node child in node.Nodes)
				{
					NodeToString(sb, child, null);
				}
			}
			return sb.ToString();
		}

		public void Save(Node node, string path)
		{
			// Builds the file name from the node name with a backslash, so path is a directory and
			// the node needs a name.
			Save(node, path + "\\" + node.Name + ".ini", false);
		}

		public void Save(Node node, string path, bool standAlone)
		{
			if (Encoding == null) {
				File.WriteAllText(path, ToIniString(node, standAlone));
			}else
	        	File.WriteAllText(path, ToIniString(node, standAlone), Encoding);
		}

		private void NodeToString(StringBuilder sb, Node node, string parentTitle)
		{
			string title;

			if (string.IsNullOrEmpty(parentTitle))
			{
				// no more upper level
				title = node.Name;
			}
			else
			{
				// Child headers carry the full dotted path, e.g. "a.b.c", so SectionDot loading
				// can rebuild the tree.
				title = parentTitle + SectionSeparator + node.Name;
			}

			// Section line
			sb.AppendLine(SectionOpen + title + SectionClose);

			// Setting content
			foreach (Setting item in node.Settings)
			{
				sb.AppendLine(SettingToString(item));
			}

			// Set one line space
			sb.AppendLine();

			// Child node content
			foreach (Node child in node.Nodes)
			{
				NodeToString(sb, child, title);	// process into string
			}
		}

		public string SettingToString(Setting item)
		{
			if (item.IsComment)
			{
				// this line is comment
				return CommentSign + item.Name;
			}
			// A null value writes only the name, which is how blank and bare lines round-trip.
			if (item.Value == null)
			{
				// name only
				return item.Name;
			}
			// normal
			return item.Name + EqualSign + item.Value;
		}
		#endregion
	}
}
