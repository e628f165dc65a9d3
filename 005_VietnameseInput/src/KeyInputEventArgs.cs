/*
 * Wraps one KeyInfo for key events; handlers set Cancel to consume the key, as HandleKeyDown does
 * for navigation keys and F-key picks.
 */
namespace VietnameseInput
{
    public sealed class KeyInputEventArgs : System.ComponentModel.CancelEventArgs
    {
        KeyInfo _key;
        public KeyInputEventArgs(KeyInfo key)
        {
            this.Key = key;
        }

        public KeyInfo Key
        {
            get
            {
                return _key;
            }
            private set
            {
                _key = value;
            }
        }
    }
}
