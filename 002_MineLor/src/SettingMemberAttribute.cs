/*
 * A marker attribute with no data, allowed at most once on a field or property.
 */
using System;

namespace MineLor
{
	[AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = false)]
	public sealed class SettingMemberAttribute : Attribute
	{
		public SettingMemberAttribute()
		{
		}
	}
}
