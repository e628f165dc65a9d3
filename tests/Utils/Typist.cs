using System.Text;
using A;
using GoTiengViet;
using GoTiengViet.Utils;

namespace Tests.Utils
{
	/// <summary>
	/// Types keys into a WordProcessor joined as the program joins it and keeps the text a host
	/// would show: each output replaces the tail, then a key that was not taken is typed.
	/// '\b' stands for Backspace.
	/// </summary>
	public sealed class Typist
	{
		public readonly WordProcessor Processor;
		public readonly StringBuilder Text = new StringBuilder();

		public Typist(string keyMap)
		{
			Processor = new WordProcessor(new DictionaryUtils(), DictionaryFile.Read(), null);
			Processor.KeyMap = GoTiengVietUtils.GetKeyMappingStorage(null).GetKeyFunction(keyMap);
		}

		public string Type(string keys)
		{
			foreach (char c in keys)
			{
				bool taken;
				if (c == '\b')
				{
					taken = Processor.UndoWorkingStringLastModify();
					if (!taken)
					{
						Text.Length--;
						Processor.MacroContext.Reset();
						continue;
					}
				}
				else
					taken = c == ' ' ? Processor.HandleChar(' ') : Processor.HandleChar(c, false);
				Apply();
				if (!taken)
					Text.Append(c);
			}
			return Text.ToString();
		}

		public void Apply()
		{
			var output = Processor.MacroContext;
			if (output.FirstValue != null)
				Text.Length -= output.FirstValue.Length;
			if (output.SecondValue != null)
				Text.Append(output.SecondValue);
			output.Reset();
		}
	}
}
