/*
 * Carries one string from the suggestion popup, either a suggestion's text or a hot key name,
 * fixed at construction.
 */
using System;

namespace GoTiengViet.ViewModels
{
    public sealed class PopupItemSelectedEventArgs : EventArgs
    {
        private string suggestion;

        public PopupItemSelectedEventArgs(string suggestion)
        {
            Suggestion = suggestion;
        }

        public string Suggestion
        {
            get { return suggestion; }
            private set { suggestion = value; }
        }
    }
}
