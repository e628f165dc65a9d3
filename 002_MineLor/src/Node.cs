using System;
using System.Collections.Generic;

namespace MineLor
{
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
}
