using System.Text;
using System.Collections.Generic;
namespace A
{
    public static class CodeMapText
    {
        /// <summary>
        /// Determines whether dictionary contains unicode characters.
        /// </summary>
        /// <param name="dictionary">The dictionary.</param>
        public static bool ContainsUnicode(Dictionary<char, string> dictionary)
        {
            // A null dictionary is reported as containing unicode, so callers take the wider path.
            if (dictionary == null) return true;
            foreach (string outChar in dictionary.Values)
            {
                foreach (var c in outChar)
                {
                    // Any character above 255 cannot fit in one byte.
                    if (c > byte.MaxValue)
                    {
                        return true;
                    }
                }
            }
            return false;
        }
        /// <summary>
        /// Decompresses the specified string with the dictionary.
        /// </summary>
        /// <param name="dictionary">The dictionary.</param>
        /// <param name="uncompressedString">The uncompressed string.</param>
        /// <returns></returns>
        public static string Convert(Dictionary<char, string> dictionary, IEnumerable<char> uncompressedString)
        {
            var result = new StringBuilder();
            string value;
            foreach (char c in uncompressedString)
            {
                // Characters without an entry are copied as they are.
                if (dictionary.TryGetValue(c, out value))
                    result.Append(value);
                else
                    result.Append(c);
            }
            return result.ToString();
        }
        /// <summary>
        /// Gets the length if printed dictionary
        /// </summary>
        /// <param name="dictionary">The dictionary.</param>
        /// <param name="value">The value.</param>
        /// <returns></returns>
        public static int GetConvertedLength(Dictionary<char, string> dictionary, IEnumerable<char> value)
        {
            var sum = 0;
            string mappedText;
            foreach (char c in value)
            {
                // Gives the length Convert would return without building the string: e.g. with 'x'
                // mapped to "abc", "xy" measures 3 + 1 = 4.
                if (dictionary.TryGetValue(c, out mappedText))
                    sum += mappedText.Length;
                else
                    sum++;
            }
            return sum;
        }
        /// <summary>
        /// Gets the length of specified key in dictionary
        /// </summary>
        /// <param name="dictionary">The dictionary.</param>
        /// <param name="key">The key.</param>
        /// <returns></returns>
        public static int GetConvertedLength(Dictionary<char, string> dictionary, char key)
        {
            string value;
            if (dictionary.TryGetValue(key, out value))
                return value.Length;
            // A key with no entry stands for itself, so it counts as one character.
            return 1;
        }
    }
}
