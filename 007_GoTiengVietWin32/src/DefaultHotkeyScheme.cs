using MineLor.Interop.Enums;
using VietnameseInput;

namespace GoTiengViet.Win32 {
	/// <summary>
	/// Each method builds a new HotKeyItem on every call, so callers never share an instance;
	/// the key combination is fixed here and the press is kept from other programs.
	/// </summary>
	public sealed class DefaultHotkeyScheme : HotkeyScheme {
		#region Methods

		#region Public methods

		public IHotKeyItem Switch()
		{
			// VK.NONE means the modifiers alone form the shortcut.
			return new HotKeyItem( new HotKey(MOD.MOD_ALT|MOD.MOD_CONTROL, VK.NONE) );
		}

		public IHotKeyItem Undo()
		{
			return new HotKeyItem( new HotKey(MOD.MOD_ALT, VK.BACK) );
		}

		public IHotKeyItem ClearState()
		{
			return new HotKeyItem( new HotKey(MOD.MOD_CONTROL|MOD.MOD_SHIFT, VK.NONE) );
		}

		public IHotKeyItem AcceptSuggestion()
		{
			return new HotKeyItem( new HotKey(MOD.MOD_CONTROL, VK.NONE) );
		}

		public IHotKeyItem DeleteWord()
		{
			// Tab with no modifier is captured, so plain Tab stops reaching other programs.
			return new HotKeyItem( new HotKey(MOD.MOD_NONE, VK.TAB) );
		}

		public IHotKeyItem Exit()
		{
			return new HotKeyItem( new HotKey(MOD.MOD_ALT|MOD.MOD_CONTROL, VK.F9) );
		}

		#endregion

		#endregion
	}
}
