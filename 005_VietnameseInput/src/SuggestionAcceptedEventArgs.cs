/*
 * Reports an accepted suggestion through InsertTextEvent: Filter is the active filter text that
 * produced the pick, and Result is the chosen item's text.
 */
using System;

namespace VietnameseInput
{
    public sealed class SuggestionAcceptedEventArgs : EventArgs
    {
        String _filter;
        String _result;
        public SuggestionAcceptedEventArgs(String filter, String result)
        {
            this.Filter = filter;
            this.Result = result;
        }
        public String Filter
        {
            get { return _filter; }
            private set { _filter = value; }
        }
        public String Result
        {
            get { return _result; }
            private set { _result = value; }
        }

    }
}
