/*
 * Holds the child nodes of one owner Node and finds them by name, comparing case-insensitively
 * under the current culture. AddUnique, AddNew and GetOrAdd set each added node's Parent to the
 * owner, while the inherited Add and Insert leave Parent as it is. GetPath and GetOrAddPath walk
 * down one name per level through each node's Nodes collection.
 */
using System;
using System.Collections.Generic;

namespace MineLor
{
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
					// The scan is linear, and the throw comes before Add, so neither the
					// collection nor the node's Parent changes.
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
			// An empty path gives null, and a name missing at any level also ends the walk with
			// null.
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
				// No duplicate check is needed here, since Get just found no match under the same
				// comparison.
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
}
