/*
 * Lets typing code feed filters, key events and mouse events to suggestions, and receive accepted
 * text through InsertTextEvent; IsNull marks the do-nothing implementation.
 */
using System;

namespace VietnameseInput
{
    public interface ISuggestionService
    {
        Boolean IsNull { get; }
        Boolean IsSuggestionEnabled { get; set; }
        event EventHandler<SuggestionAcceptedEventArgs> InsertTextEvent;
        void HideSuggestions();
        void HandleKeyDown(KeyInputEventArgs e);
        void SaveUsedKeywords();
        void UpdateFilters(String[] filters);
        void HandleMouseMove(MouseHookEventArgs e);
    }
}
