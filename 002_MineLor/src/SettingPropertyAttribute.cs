/*
 * A marker attribute with no data that may be placed only on properties.
 */
using System;

namespace MineLor
{
	[AttributeUsage(AttributeTargets.Property)]
	public sealed class SettingPropertyAttribute : Attribute
	{
		public SettingPropertyAttribute()
		{
		}
	}
}
