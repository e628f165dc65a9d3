using System;
using System.Collections.Generic;

namespace MineLor
{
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
			return Array.IndexOf(array, item) >= 0;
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
			int count = 0;
			foreach (T current in items)
			{
				if (current.Equals(item))
				{
					count++;
				}
			}
			return count;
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
			int index = Array.IndexOf(source, item);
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
}
