/*
 * Holds two nullable strings and a counter, which Reset clears together and HasContent tests
 * together.
 */
namespace GoTiengViet.Core
{
    public sealed class SmartString
    {
        public string FirstValue;
        public string SecondValue;
        public int Count;

        public SmartString() { }

        public void Reset()
        {
            this.FirstValue = null!;
            this.SecondValue = null!;
            this.Count = 0;
        }

        /// <summary>
        /// A negative Count with both strings null reads as empty.
        /// </summary>
        public bool HasContent() => this.FirstValue != null || this.SecondValue != null || this.Count > 0;
    }
}
