using System;

namespace VietnameseInput
{
    public sealed class HotKeyBinding
    {
        IHotKeyItem _hotKey;
        Func<bool> _action;

        /// <summary>
        /// The parameterless constructor leaves HotKey and Action null; both must be set before the
        /// binding is added, or OnHotKeyPressed will call a null action.
        /// </summary>
        public HotKeyBinding()
        {
        }

        public HotKeyBinding(IHotKeyItem hotKey, Func<bool> action)
        {
            this.HotKey = hotKey;
            this.Action = action;
        }

        public IHotKeyItem HotKey
        {
            get { return _hotKey; }
            set { _hotKey = value; }
        }

        /// <returns>Handled</returns>
        public Func<bool> Action
        {
            get { return _action; }
            set { _action = value; }
        }
    }
}
