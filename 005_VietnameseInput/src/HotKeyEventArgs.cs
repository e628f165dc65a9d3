/*
 * Carries the hot keys that one key press matched; a handler that acts on one of them sets Cancel,
 * as SuggestionService does after accepting a suggestion.
 */
using System.Collections.Generic;

namespace VietnameseInput
{
    public sealed class HotKeyEventArgs : System.ComponentModel.CancelEventArgs
    {
        IEnumerable<IHotKeyItem> _hotKeys;

        public HotKeyEventArgs(
            IEnumerable<IHotKeyItem> hotKeys)
        {
            this.HotKeys = hotKeys;
        }

        public IEnumerable<IHotKeyItem> HotKeys
        {
            get { return _hotKeys; }
            private set { _hotKeys = value; }
        }
    }
}
