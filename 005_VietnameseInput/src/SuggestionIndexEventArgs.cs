/*
 * Carries the result index the view reports through IndexSelected; the service accepts that index
 * directly.
 */
using System;

namespace VietnameseInput
{
    public sealed class SuggestionIndexEventArgs : EventArgs
    {
        private readonly int _index;
        public SuggestionIndexEventArgs(int index)
        {
            this._index = index;
        }

        public int Index
        {
            get { return this._index; }
        }
    }
}
