using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Reflection;
using System.Collections;
using System.Runtime.Serialization.Formatters.Binary;

namespace MineLor
{
	public interface ITextConvertible
	{
		string ToText();
		void FromText(string text);
	}

	public static class AppPath
	{
		public static string GetDirectory() => Path.GetDirectoryName(GetLocation());

		public static string GetLocation()
		{
			// The entry assembly is null when hosted from unmanaged code, so the executing
			// assembly is used then.
			if (Assembly.GetEntryAssembly() == null)
			{
				return Assembly.GetExecutingAssembly().Location;
			}
			return Assembly.GetEntryAssembly().Location;
		}
	}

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
			int line_num = 0;
			// Settings placed before the first section line belong to the root node itself;
			// line_num is left on the last line consumed.
			ParseContent(node, lines, count, ref line_num);  // Load node's content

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
			while (start <= end)	// splint not end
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
		public string ToIniString(Node node, bool use_this_node_as_stand_alone)
		{
			StringBuilder sb = new StringBuilder();
			string title = node.Name;
			// A stand-alone node is written with its own header; otherwise only its children are
			// written and the node's own settings are dropped.
			if (use_this_node_as_stand_alone && !string.IsNullOrEmpty(title))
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

		public void Save(Node node, string path, bool use_this_node_as_stand_alone)
		{
			if (Encoding == null) {
				File.WriteAllText(path, ToIniString(node, use_this_node_as_stand_alone));
			}else
	        	File.WriteAllText(path, ToIniString(node, use_this_node_as_stand_alone), Encoding);
		}

		private void NodeToString(StringBuilder sb, Node node, string upper)
		{
			string title;

			if (string.IsNullOrEmpty(upper))
			{
				// no more upper level
				title = node.Name;
			}
			else
			{
				// Child headers carry the full dotted path, e.g. "a.b.c", so SectionDot loading
				// can rebuild the tree.
				title = upper + SectionSeparator + node.Name;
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

	public static class CollectionExtensions
	{
		public static bool ContainsIgnoreCase(this IEnumerable<string> items, string value)
		{
			foreach (string str in items)
			{
				if (string.Compare(str, value, StringComparison.CurrentCultureIgnoreCase) == 0)
				{
					return true;
				}
			}
			return false;
		}

		public static bool Has<T>(this T[] array, T item)
		{
			return Array.IndexOf<T>(array, item) >= 0;
		}

		public static T[] ToArrayFrom<T>(this List<T> list, int start)
		{
			T[] array = new T[list.Count - start];
			list.CopyTo(start, array, 0, array.Length);
			return array;
		}

		public static T[] ToArrayRange<T>(this List<T> list, int start, int count)
		{
			T[] array = new T[count];
			list.CopyTo(start, array, 0, count);
			return array;
		}

		public static T[] ToArrayLast<T>(this List<T> list, int count)
		{
			T[] array = new T[count];
			list.CopyTo(list.Count - count, array, 0, count);
			return array;
		}

		public static T[] SubArray<T>(this T[] source, int start)
		{
			T[] array = new T[source.Length - start];
			Array.Copy(source, start, array, 0, source.Length - start);
			return array;
		}

		public static T[] SubArray<T>(this T[] source, int start, int count)
		{
			T[] array = new T[count];
			Array.Copy(source, start, array, 0, count);
			return array;
		}

		public static int CountOf<T>(this IEnumerable<T> items, T item)
		{
			int num = 0;
			foreach (T current in items)
			{
				if (current.Equals(item))
				{
					num++;
				}
			}
			return num;
		}

		public static int IndexOfOccurrence<T>(this IEnumerable<T> items, T item, int occurrence)
		{
			int index = 0;
			int found = 0;
			foreach (T current in items)
			{
				if (current.Equals(item))
				{
					found++;
					if (found == occurrence)
					{
						return index;
					}
				}
				index++;
			}
			return -1;
		}

		public static void MoveTo<T>(this IList<T> list, T item, int index)
		{
			list.Remove(item);
			list.Insert(index, item);
		}

		public static void Move<T>(this IList<T> list, int from, int to)
		{
			T value = list[from];
			list.RemoveAt(from);
			list.Insert(to, value);
		}

		public static T[] AppendItems<T>(this T[] source, params T[] items)
		{
			T[] array = new T[source.Length + items.Length];
			Array.Copy(source, array, source.Length);
			items.CopyTo(array, source.Length);
			return array;
		}

		public static T[] RemoveItem<T>(this T[] source, T item)
		{
			int index = Array.IndexOf<T>(source, item);
			if (index < 0)
			{
				throw new ArgumentException();
			}
			return source.RemoveAtIndex(index);
		}

		public static T[] RemoveAtIndex<T>(this T[] source, int index)
		{
			if (index >= source.Length)
			{
				throw new ArgumentOutOfRangeException();
			}
			// The new array is one shorter than source; a negative index is not checked here.
			T[] array = new T[source.Length - 1];
			if (index > 0)
			{
				Array.Copy(source, array, index);
			}
			// Copies the tail after the removed slot unless the removed item was last.
			if (index < array.Length)
			{
				Array.Copy(source, index + 1, array, index, array.Length - index);
			}
			return array;
		}

		public static void RemoveLast<T>(this List<T> list, int count)
		{
			list.RemoveRange(list.Count - count, count);
		}

		public static void RemoveFrom<T>(this List<T> list, int start)
		{
			list.RemoveRange(start, list.Count - start);
		}

		/// <summary>
		/// True when other is a prefix of chars; an empty other is always a prefix, and a shorter
		/// chars returns false.
		/// </summary>
		public static bool StartsWithSequence(this IEnumerable<char> chars, IEnumerable<char> other)
		{
			using (IEnumerator<char> enumerator = other.GetEnumerator())
			{
				foreach (char c in chars)
				{
					if (enumerator.MoveNext())
					{
						if (c != enumerator.Current)
						{
							return false;
						}
					}
					else
					{
						return true;
					}
				}
				if (enumerator.MoveNext())
				{
					return false;
				}
			}
			return true;
		}
		public static char[] ToLowerChars(this IList<char> chars)
		{
			char[] array = new char[chars.Count];
			for (int i = 0; i < array.Length; i++)
			{
				array[i] = char.ToLower(chars[i]);
			}
			return array;
		}

		public static char[] ToUpperChars(this IList<char> chars)
		{
			char[] array = new char[chars.Count];
			for (int i = 0; i < array.Length; i++)
			{
				array[i] = char.ToUpper(chars[i]);
			}
			return array;
		}

		public static IEnumerable<TResult> Map<TSource, TResult>(this IEnumerable<TSource> items, Func<TSource, TResult> selector)
		{
			return new SelectEnumerable<TSource, TResult>(items, selector);
		}
	}

	public static class StringExtensions
	{
		public static string TrimAtNull(this string text)
		{
			int index = text.IndexOf('\0');
			if (index < 0)
			{
				return text;
			}
			return text.Remove(index);
		}

		public static string CollapseRepeats(this string text, char c)
		{
			int last = text.Length - 1;
			StringBuilder stringBuilder = new StringBuilder(text.Length);
			int i = 0;
			while (i <= last)
			{
				stringBuilder.Append(text[i]);
				if (text[i] == c)
				{
					i++;
					while (i <= last && text[i] == c)
					{
						i++;
					}
				}
				else
				{
					i++;
				}
			}
			return stringBuilder.ToString();
		}

		public static string[] SplitLines(this string text)
		{
			// Splits only on CR LF pairs; lone LF or CR stay inside the lines.
			return SplitBy(text, "\r\n");
		}

		private static string[] SplitBy(string text, string separator)
		{
			List<string> list = new List<string>();
			int start;
			int length = separator.Length;
			// A leading separator is skipped, so no empty first line is produced for it; a
			// trailing separator adds no empty last line either.
			if (text.StartsWith(separator, StringComparison.CurrentCultureIgnoreCase))
			{
				start = length;
			}
			else
			{
				start = 0;
			}
			for (int i = start; i <= text.Length - length; i++)
			{
				if (text[i] == separator[0])
				{
					bool matched = true;
					for (int j = 1; j < length; j++)
					{
						if (text[i + j] != separator[j])
						{
							matched = false;
						}
					}
					if (matched)
					{
						int end = i;
						if (start < end)
						{
							list.Add(text.Substring(start, end - start));
						}
						else
						{
							list.Add(string.Empty);
						}
						// Jumps past the separator; the i-- offsets the loop's i++.
						i += length;
						start = i;
						i--;
					}
				}
			}
			if (start <= text.Length - 1)
			{
				list.Add(text.Substring(start, text.Length - start));
			}
			return list.ToArray();
		}

		public static bool IsAllLower(this IEnumerable<char> chars)
		{
			// Stays false when no letter is seen, so "123" is neither all lower nor all upper.
			bool result = false;
			foreach (char c in chars)
			{
				if (char.IsLetter(c))
				{
					result = true;
					if (char.IsUpper(c))
					{
						return false;
					}
				}
			}
			return result;
		}

		public static bool IsAllUpper(this IEnumerable<char> chars)
		{
			bool result = false;
			foreach (char c in chars)
			{
				if (char.IsLetter(c))
				{
					result = true;
					if (char.IsLower(c))
					{
						return false;
					}
				}
			}
			return result;
		}

		public static bool IsAllSpaces(this IEnumerable<char> chars)
		{
			foreach (char c in chars)
			{
				if (c != ' ')
				{
					return false;
				}
			}
			return true;
		}

		public static bool StartsWithProper(this string text, string prefix)
		{
			// Requires text to be strictly longer than prefix, so "ab".StartsWithProper("ab") is
			// false.
			return text.Length > prefix.Length && text.StartsWith(prefix);
		}

		/// <summary>
		/// The number of leading characters the two strings share, e.g. 2 for "than" and "thân".
		/// </summary>
		public static int CommonPrefixLength(this string text, string other)
		{
			int count = Math.Min(text.Length, other.Length);
			int i = 0;
			while (i < count && text[i] == other[i])
			{
				i++;
			}
			return i;
		}

		public static bool StartsEqual(this string text, string other, int count)
		{
			// Both strings must have at least count characters, or indexing throws.
			for (int i = 0; i < count; i++)
			{
				if (text[i] != other[i])
				{
					return false;
				}
			}
			return true;
		}
	}
}

namespace MineLor
{
	public static class RangeExtensions
	{
		/// <summary>
		/// Verify a element inside inclusive range or not.
		/// </summary>
		/// <param name="element"></param>
		/// <param name="value_1"></param>
		/// <param name="value_2"></param>
		/// <returns></returns>
		public static bool IsBetween<T>(this T element, T value_1, T value_2) where T : System.IComparable<T>
		{
			// Bounds may come in either order; IsBetween(5, 10, 1) checks 1 to 10 inclusive.
			T lower;
			T upper;
			if (value_1.CompareTo(value_2) < 0)
			{
				lower = value_1;
				upper = value_2;
			}
			else
			{
				lower = value_2;
				upper = value_1;
			}
			return element.CompareTo(lower) >= 0 && element.CompareTo(upper) <= 0;
		}

		/// <summary>
		/// Verify inclusive range of a element using non-generic IComparable.
		/// </summary>
		/// <param name="element"></param>
		/// <param name="value_1"></param>
		/// <param name="value_2"></param>
		/// <returns></returns>
		public static bool IsBetweenComparable<T>(this T element, T value_1, T value_2) where T : IComparable
		{
			T lower;
			T upper;
			if (value_1.CompareTo(value_2) < 0)
			{
				lower = value_1;
				upper = value_2;
			}
			else
			{
				lower = value_2;
				upper = value_1;
			}
			return element.CompareTo(lower) >= 0 && element.CompareTo(upper) <= 0;
		}
	}
	/// <summary>
	/// Extension Method
	/// </summary>
	public static class ObjectExtensions
	{
		/// <summary>
		/// Make a clone of this but using serialization instead of MemberwiseClone().
		/// </summary>
		/// <param name="element"></param>
		/// <returns></returns>
		public static T DeepClone<T>(this T element)
		{
			using (MemoryStream memoryStream = new MemoryStream())
			{
				BinaryFormatter binaryFormatter = new BinaryFormatter();
				// The type must be marked serializable for BinaryFormatter, or Serialize throws.
				binaryFormatter.Serialize(memoryStream, element);
				memoryStream.Seek(0L, SeekOrigin.Begin);
				return (T)binaryFormatter.Deserialize(memoryStream);
			}
		}

		/// <summary>
		/// Check self is nullable or not.
		/// </summary>
		/// <param name="type"></param>
		/// <returns></returns>
		public static bool IsNullable(this Type type)
		{
			if (type.IsGenericType)
			{
				Type genericTypeDefinition = type.GetGenericTypeDefinition();
				if (genericTypeDefinition != null)
				{
					return genericTypeDefinition == typeof(Nullable<>);
				}
			}
			return false;
		}

		/// <summary>
		/// Check an interface implemented by another type or not.
		/// </summary>
		/// <param name="type"></param>
		/// <param name="interfaceType"></param>
		/// <returns></returns>
		public static bool Implements(this Type type, Type interfaceType)
		{
			// Looks the interface up by full name, ignoring case only when the flag is true; here
			// it is false.
			return type.GetInterface(interfaceType.FullName, false) != null;
		}
	}

	[AttributeUsage(AttributeTargets.Property)]
	public sealed class SettingPropertyAttribute : Attribute
	{
		public SettingPropertyAttribute()
		{
		}
	}

	[AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = false)]
	public sealed class SettingMemberAttribute : Attribute
	{
		public SettingMemberAttribute()
		{
		}
	}
	#region WEIRD_ENUMERABLE
	public sealed class SelectEnumerable<TSource, TResult> : IEnumerable<TResult>, IEnumerable
	{
		private readonly IEnumerable<TSource> source;

		private readonly Func<TSource, TResult> selector;

		public SelectEnumerable(IEnumerable<TSource> source, Func<TSource, TResult> selector)
		{
			this.source = source;
			this.selector = selector;
		}

		public IEnumerator<TResult> GetEnumerator()
		{
			return new Enumerator(this.source, this.selector);
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return this.GetEnumerator();
		}
		
		private sealed class Enumerator : IEnumerator<TResult>, IDisposable, IEnumerator
		{
			private readonly Func<TSource, TResult> selector;
	
			private readonly IEnumerator<TSource> inner;	// core
	
			public Enumerator(IEnumerable<TSource> source, Func<TSource, TResult> selector)
			{
				this.selector = selector;
				this.inner = source.GetEnumerator();
			}

			public void Dispose()
			{
				this.inner.Dispose();
			}

			/// <summary>
			/// Mapping is lazy: selector runs on each read of Current, so reading twice calls it
			/// twice.
			/// </summary>
			public bool MoveNext()
			{
				return this.inner.MoveNext();
			}

			public void Reset()
			{
				this.inner.Reset();
			}

			public TResult Current {
                get{
    				return this.selector(this.inner.Current);
    			}
			}

			object IEnumerator.Current {
                get{
    				return this.Current;
    			}
			}
		}
	}
	#endregion
	#region BIG 2 CLASS
	/// <summary>
	/// A setting collection 
	/// </summary>
	public sealed class SettingCollection : List<Setting>
	{
		/// <summary>
		/// Used by every lookup and by AddUnique; parsing switches it to case-sensitive when
		/// CaseSensitive is set.
		/// </summary>
		public StringComparison Comparison = StringComparison.CurrentCultureIgnoreCase;

		public SettingCollection()
		{
		}

		public void AddUnique(Setting setting)
		{
			foreach (Setting existing in this)
			{
				if (string.Compare(existing.Name, setting.Name, this.Comparison) == 0)
				{
					throw new ArgumentException("A setting with same name has existed : " + setting.Name);
				}
			}
			this.Add(setting);
		}

		public Setting Get(string name)
		{
			foreach (Setting setting in this)
			{
				if (string.Compare(setting.Name, name, this.Comparison) == 0)
				{
					return setting;
				}
			}
			return null;
		}

		public Setting GetOrAdd(string name)
		{
			Setting setting = this.Get(name);
			if (setting == null)
			{
				setting = new Setting();
				setting.Name = name;
				// Plain Add is safe here since Get just found no match under the same comparison.
				this.Add(setting);
			}
			return setting;
		}

		public bool RemoveByName(string name)
		{
			for (int i = 0; i < this.Count; i++)
			{
				if (string.Compare(base[i].Name, name, this.Comparison) == 0)
				{
					this.RemoveAt(i);
					return true;
				}
			}
			return false;
		}
	}
	
	/// <summary>
	/// A collection for nodes inside Node object.
	/// </summary>
	public sealed class NodeCollection : List<Node>
	{
		private readonly Node owner;

		internal NodeCollection(Node owner)
		{
			this.owner = owner;
		}

		public Node Owner
		{
			get
			{
				return this.owner;
			}
		}

		public void AddUnique(Node node)
		{
			string name = node.Name;
			foreach (Node existing in this)
			{
				// Node names always compare ignoring case, separate from the setting comparison.
				if (string.Compare(existing.Name, name, StringComparison.CurrentCultureIgnoreCase) == 0)
				{
					throw new ArgumentException("A node with same name has existed : " + name);
				}
			}
			this.Add(node);
			node.Parent = this.owner;
		}

		public Node AddNew(string name)
		{
			Node node = new Node();
			node.Name = name;
			this.AddUnique(node);
			return node;
		}

		public int IndexOfName(string name)
		{
			for (int i = 0; i < this.Count; i++)
			{
				if (string.Compare(base[i].Name, name, StringComparison.CurrentCultureIgnoreCase) == 0)
				{
					return i;
				}
			}
			return -1;
		}

		public Node Get(string name)
		{
			int index = this.IndexOfName(name);
			if (index < 0)
			{
				return null;
			}
			return base[index];
		}

		public Node GetPath(params string[] names)
		{
			if (names.Length == 0)
			{
				return null;
			}
			Node node = this.Get(names[0]);
			for (int i = 1; i < names.Length; i++)
			{
				if (node == null)
				{
					return null;
				}
				node = node.Nodes.Get(names[i]);
			}
			return node;
		}

		public Node GetOrAdd(string name)
		{
			Node node = this.Get(name);
			if (node == null)
			{
				node = new Node();
				node.Name = name;
				this.Add(node);
				node.Parent = this.owner;
			}
			return node;
		}

		public Node GetOrAddPath(string[] names)
		{
			// names must hold at least one element, or indexing throws.
			Node node = this.GetOrAdd(names[0]);
			for (int i = 1; i < names.Length; i++)
			{
				node = node.Nodes.GetOrAdd(names[i]);
			}
			return node;
		}

		public bool RemoveByName(string name)
		{
			int index = this.IndexOfName(name);
			if (index >= 0)
			{
				this.RemoveAt(index);
				return true;
			}
			return false;
		}
	}

	/// <summary>
	/// A node in dynamic structure.
	/// </summary>
	public sealed class Node
	{
		private string name;

		private Node parent;

		private NodeCollection nodes;

		private SettingCollection settings;

		public Node()
		{
			this.Nodes = new NodeCollection(this);
			this.Settings = new SettingCollection();
		}

		public string Name
		{
			get
			{
				return this.name;
			}
			set
			{
				this.name = value;
			}
		}

		public Node Parent
		{
			get
			{
				return this.parent;
			}
			set
			{
				this.parent = value;
			}
		}

		public int Depth
		{
			get
			{
				int depth = 0;
				Node node = this;
				while (node.Parent != null)
				{
					node = node.Parent;
					depth++;
				}
				return depth;
			}
		}

		public string[] FullPath
		{
			get
			{
				// Walks to the root; the root's own name, null after a plain Parse, becomes the
				// first entry.
				List<string> list = new List<string>(this.Depth);
				Node node = this;
				do
				{
					list.Add(node.Name);
					node = node.Parent;
				}
				while (node != null);
				string[] array = list.ToArray();
				Array.Reverse(array);
				return array;
			}
		}

		public NodeCollection Nodes
		{
			get
			{
				return this.nodes;
			}
			private set
			{
				this.nodes = value;
			}
		}

		public SettingCollection Settings
		{
			get
			{
				return this.settings;
			}
			private set
			{
				this.settings = value;
			}
		}

		public Node GetOrAddNode(string name)
		{
			return this.GetNode(name) ?? this.Nodes.AddNew(name);
		}

		public Node GetNode(string name)
		{
			return this.Nodes.Get(name);
		}

		public Node GetNode(params string[] names)
		{
			return this.Nodes.GetPath(names);
		}

		public bool HasNode(string name)
		{
			return this.Nodes.Get(name) != null;
		}

		public object GetValue(string name)
		{
			return this.GetValue(name, null);
		}

		public object GetValue(string name, object def)
		{
			Setting setting = this.Settings.Get(name);
			if (setting != null)
			{
				return setting.Value;
			}
			return def;
		}

		public T GetValue<T>(string name)
		{
			return this.GetValue<T>(name, default(T));
		}

		public T GetValue<T>(string name, T def)
		{
			Setting setting = this.Settings.Get(name);
			if (setting != null && setting.Value != null)
			{
				// Cast attempt after the type check succeeds only for null-free boxing cases; a
				// mismatched type falls back to def.
				if (setting.Value is T)
				{
					return (T)setting.Value;
				}
				try
				{
					return (T)setting.Value;
				}
				catch (InvalidCastException)
				{
				}
			}
			return def;
		}

		public bool HasSetting(string name)
		{
			return this.Settings.Get(name) != null;
		}

		public bool IsSettingOfType<T>(string name)
		{
			Setting setting = this.Settings.Get(name);
			return setting != null && setting.Value != null && setting.Value is T;
		}

		public void SetValue(string name, object value)
		{
			this.Settings.GetOrAdd(name).Value = value;
		}

		public string[] NodeNames()
		{
			List<string> list = new List<string>();
			foreach (Node node in this.Nodes)
			{
				list.Add(node.Name);
			}
			return list.ToArray();
		}
	}

	public sealed class Setting
	{
		public Setting()
		{
		}

		public Setting(string name, object value, bool isComment)
		{
			this.Name = name;
			this.Value = value;
			this.IsComment = isComment;
		}

		public string Name
		{
			get
			{
				return this.name;
			}
			set
			{
				this.name = value;
			}
		}

		public object Value
		{
			get
			{
				return this.value;
			}
			set
			{
				this.value = value;
			}
		}

		public bool IsComment
		{
			get
			{
				return this.isComment;
			}
			set
			{
				this.isComment = value;
			}
		}

		private string name;

		private object value;

		private bool isComment;
	}
	#endregion
}
