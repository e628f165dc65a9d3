/*
 * Holds a word list and answers membership by searching only the block of words that share the
 * query's first letter. Load records the index where each block starts, keyed by the mark-stripped
 * lower-case first letter. TryGetRange turns that start into a first-to-last range, and IndexOf
 * compares hash codes of lower-cased words inside the range. The hash array is built on the first
 * lookup and discarded by Load and Clear, so a new list always gets new hashes.
 */
namespace A
{
using System;
using System.Collections.Generic;

public sealed class WordDictionary
{
    string[] words;
    public string[] Words
    {
        get { return words; }
    }

    /// <summary>
    /// Maps each stripped lower-case first letter to the index where its block begins.
    /// </summary>
    readonly Dictionary<char, int> firstLetterIndex = new Dictionary<char, int>();

    public WordDictionary()
    {
        
    }

    public void Clear()
    {
        words = null;
        hashes = null;
        firstLetterIndex.Clear();
    }

    /// <summary>
    /// The list must keep words whose first letters strip to the same letter together, and no word
    /// may be empty. Only a change of first letter is examined; for example, á after a strips to a
    /// again and adds nothing. A stripped letter that returns after another block reaches
    /// Dictionary.Add a second time and throws.
    /// </summary>
    public void Load(string[] list)
    {
        words = list;
        hashes = null;
        firstLetterIndex.Clear();
        char lastKey = '\0';
        char lastFirst = '\0';
        for (int i = 0; i < list.Length; i++) {
            char first = char.ToLower(list[i][0]);
            if (lastFirst != first) {
                lastFirst = first;
                first = VietnameseChars.StripMarks(first);
                if (first != lastKey) {
                    lastKey = first;
                    firstLetterIndex.Add(lastKey, i);
                }
            }
        }
    }

    int[] hashes;

    void BuildHashes()
    {
        hashes = new int[Words.Length];
        for (int i = 0; i < this.hashes.Length; i++) {
            hashes[i] = Words[i].ToLower().GetHashCode();
        }
    }

    public bool TryGetRange(char letter, out int first, out int last)
    {
        letter = VietnameseChars.StripMarks(letter);
        if (firstLetterIndex.ContainsKey(letter)) {
            first = firstLetterIndex[letter];
            // The block ends just before the block of the next code point; for example, 'a' ends
            // one before the start of 'b'. When that next letter has no block, the range runs to
            // the last word.
            char next = (char)(letter + 1);
            if (firstLetterIndex.ContainsKey(next)) {
                last = firstLetterIndex[next] - 1;
            }
            else {
                last = this.words.Length - 1;
            }
            return true;
        }
        first = -1;
        last = -1;
        return false;
    }

    /// <summary>
    /// Builds the hashes on first use, then compares the query's lower-case hash within its
    /// letter's range. A first letter with no block gives -1.
    /// </summary>
    int IndexOf(string word)
    {
        if (hashes == null) {
            BuildHashes();
        }
        string lower = word.ToLower();
        int first, last;
        if (this.TryGetRange(lower[0], out first, out last)) {
            return Array.IndexOf(hashes, lower.GetHashCode(), first, last - first + 1);
        }
        return -1;
    }

    public bool Contains(string word)
    {
        return this.IndexOf(word) >= 0;
    }
}
}
