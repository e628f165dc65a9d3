/*
 * Carries a hooked mouse event's pointer position and wheel delta; handlers may set Cancel, as
 * HandleMouseMove does when the pointer is over the suggestion window.
 */
namespace VietnameseInput
{
    public sealed class MouseHookEventArgs : System.ComponentModel.CancelEventArgs
    {
        int _x;
        int _y;
        /// <summary>
        /// SuggestionService scrolls up for a positive delta, and down for zero or negative.
        /// </summary>
        int _wheelDelta;
        public MouseHookEventArgs(int x, int y, int wheelDelta)
        {
            this.X = x;
            this.Y = y;
            this.WheelDelta = wheelDelta;
        }

        public int X
        {
            get { return _x; }
            private set { _x = value; }
        }

        public int Y
        {
            get { return _y; }
            private set { _y = value; }
        }

        public int WheelDelta
        {
            get { return _wheelDelta; }
            private set { _wheelDelta = value; }
        }
    }
}
