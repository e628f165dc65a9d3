/*
 * A named setting value with a flag that marks the entry as a comment; the parameterless
 * constructor leaves Name and Value null and IsComment false.
 */
namespace MineLor
{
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

		/// <summary>
		/// Untyped, so any object fits.
		/// </summary>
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
}
