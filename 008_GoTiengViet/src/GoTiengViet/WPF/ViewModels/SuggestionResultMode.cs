/*
 * Pairs an integer mode value with the text shown for it; the one-argument constructor uses the
 * number itself as the text, so 5 shows as "5".
 */
namespace GoTiengViet.WPF.ViewModels
{
    public sealed class SuggestionResultMode
    {
        public SuggestionResultMode(int value, string description)
        {
            this.Value = value;
            this.Description = description;
        }

        public SuggestionResultMode(int value)
        {
            this.Description = value.ToString();
            this.Value = value;
        }

        public int Value { get; private set; }
        public string Description { get; private set; }
    }
}
