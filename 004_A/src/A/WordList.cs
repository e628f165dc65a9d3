/*
 * On first use, loads the embedded word resource once, split into lines and sorted, then answers
 * membership by binary search.
 */
namespace A
{
using System;

public static class WordList
{
    static string[] words;

    public static bool Contains(string word)
    {
        if (words == null) {
            words = Resources.TuDien.Split('\n');
            Array.Sort(words);
        }
        return Array.BinarySearch(words, word) >= 0;
    }
}
}
