namespace A
{
using System;

public static class WordList
{
    static string[] words;

    public static bool Contains(string word)
    {
        if (words == null) {
            // Sorted before it is published, so a caller on another thread never searches it
            // unsorted.
            string[] list = Resources.TuDien.Split('\n');
            Array.Sort(list);
            words = list;
        }
        return Array.BinarySearch(words, word) >= 0;
    }
}
}
