using MineLor.Interop.Enums;

namespace GoTiengViet.Win32 {
	/// <summary>
	/// Each method builds a new BlockProcessing on every call, so callers never share an instance;
	/// the key combination is fixed here and the press is kept from other programs.
	/// </summary>
	public sealed class DefaultHotkeyScheme : HotkeyScheme {
		#region Methods

		#region Public methods

		public KeyboardProcessing Off()
		{
			// VK.NONE means the modifiers alone form the shortcut.
			return new BlockProcessing( new KeyCombination(MOD.ALT|MOD.CONTROL, VK.NONE) );
		}

		public KeyboardProcessing Escaping()
		{
			return new BlockProcessing( new KeyCombination(MOD.ALT, VK.BACK) );
		}

		public KeyboardProcessing Composing()
		{
			return new BlockProcessing( new KeyCombination(MOD.CONTROL|MOD.SHIFT, VK.NONE) );
		}

		public KeyboardProcessing Referencing()
		{
			return new BlockProcessing( new KeyCombination(MOD.CONTROL, VK.NONE) );
		}

		public KeyboardProcessing Backspacing()
		{
			// Tab with no modifier is captured, so plain Tab stops reaching other programs.
			return new BlockProcessing( new KeyCombination(MOD.NONE, VK.TAB) );
		}

		public KeyboardProcessing Exit()
		{
			return new BlockProcessing( new KeyCombination(MOD.ALT|MOD.CONTROL, VK.F9) );
		}

		#endregion

		#endregion
	}
}
