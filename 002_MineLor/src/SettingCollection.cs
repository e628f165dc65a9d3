using System;
using System.Collections.Generic;

namespace MineLor
{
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
}
