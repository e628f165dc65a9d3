using System;
using System.Collections.Generic;
using System.Text;

namespace MineLor
{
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
