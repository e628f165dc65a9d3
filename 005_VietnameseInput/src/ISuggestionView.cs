/*
 * Shows suggestion items; the service fills it, moves its selection, hit-tests pointer positions
 * and accepts the index that IndexSelected reports.
 */
using System;

namespace VietnameseInput
{
    public interface ISuggestionView
    {
        event EventHandler<SuggestionIndexEventArgs> IndexSelected;
        bool IsVisible { get; }
        void Hide();
        void Show();
        bool HitTest(int x, int y);
        void SetItems(string[] items);
        int GetSelectedIndex();
        /// <summary>
        /// Maps an F-key position from 0 to 23 to an index into the results.
        /// </summary>
        int GetSuggestionIndex(int hotKeyIndex);
        void MoveDown();
        void MoveUp();
        void PageUp();
        void PageDown();
        void ScrollUp();
        void ScrollDown();
        void Open();
        void Close();
    }
}
