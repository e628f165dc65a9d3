using System;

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
}
