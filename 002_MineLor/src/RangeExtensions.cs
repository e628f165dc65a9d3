using System;

namespace MineLor
{
	public static class RangeExtensions
	{
		/// <summary>
		/// Verify a element inside inclusive range or not.
		/// </summary>
		/// <param name="element"></param>
		/// <param name="bound1"></param>
		/// <param name="bound2"></param>
		/// <returns></returns>
		public static bool IsBetween<T>(this T element, T bound1, T bound2) where T : IComparable<T>
		{
			// Bounds may come in either order; IsBetween(5, 10, 1) checks 1 to 10 inclusive.
			T lower;
			T upper;
			if (bound1.CompareTo(bound2) < 0)
			{
				lower = bound1;
				upper = bound2;
			}
			else
			{
				lower = bound2;
				upper = bound1;
			}
			return element.CompareTo(lower) >= 0 && element.CompareTo(upper) <= 0;
		}

		/// <summary>
		/// Verify inclusive range of a element using non-generic IComparable.
		/// </summary>
		/// <param name="element"></param>
		/// <param name="bound1"></param>
		/// <param name="bound2"></param>
		/// <returns></returns>
		public static bool IsBetweenComparable<T>(this T element, T bound1, T bound2) where T : IComparable
		{
			T lower;
			T upper;
			if (bound1.CompareTo(bound2) < 0)
			{
				lower = bound1;
				upper = bound2;
			}
			else
			{
				lower = bound2;
				upper = bound1;
			}
			return element.CompareTo(lower) >= 0 && element.CompareTo(upper) <= 0;
		}
	}
}
