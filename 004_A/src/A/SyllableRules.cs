/*
 * Checks whole or partial syllables, split into initial, vowel and final strings, against grouped
 * tables passed to the constructor. Each table is an array of groups. initialVowels maps an
 * initial group index to the vowel group indices allowed after it, and vowelFinals maps a vowel
 * group index to the final group indices allowed after it. A check therefore finds each part's
 * group and then tests the pairing. Extra per-vowel finals loaded by SetCustomWords are tried
 * before the tables. The Add and Remove methods edit groups in place, and a mark-stripped copy of
 * the vowel groups lets unmarked vowels be matched.
 */
namespace A
{
using System;
using System.Collections.Generic;
using System.ComponentModel;
using MineLor;

public sealed class SyllableRules
{
    /// <summary>
    /// Maps a vowel string to extra finals it may take. It is checked ahead of the group tables and
    /// emptied by ClearCustomWords.
    /// </summary>
    readonly Dictionary<string, List<string>> customFinals = new Dictionary<string, List<string>>();
    /// <summary>
    /// Maps each initial added through AddInitial to the initial whose group it joined. This lets
    /// an alias of "gi" get the same ê-to-iê handling as "gi" itself.
    /// </summary>
    readonly Dictionary<string, string> initialAliases = new Dictionary<string, string>();

    string[][] vowels;
    /// <summary>
    /// Parallel to vowels: entry i holds the distinct mark-stripped forms of vowel group i. Only
    /// SetVowels fills it.
    /// </summary>
    string[][] strippedVowels;
    /// <summary>
    /// The outer arrays are kept by reference, not copied. When AddInitial, AddFinal or the Remove
    /// methods replace a group, they replace it inside the caller's arrays as well.
    /// </summary>
    readonly string[][] initials;
    readonly string[][] finals;
    /// <summary>
    /// Indexed by vowel group, each entry lists the final group indices that group may take. Entry
    /// 4 is rewritten by AllowUoCombineWithFinalSyllable.
    /// </summary>
    readonly int[][] vowelFinals;
    /// <summary>
    /// Indexed by initial group, each entry lists the vowel group indices allowed after that
    /// initial.
    /// </summary>
    readonly int[][] initialVowels;

    bool allowUoWithFinal;
    [Description("Nguyên âm UƠ có thể đi với phụ âm cuối")]
    [SettingMember]
    public bool AllowUoCombineWithFinalSyllable
    {
        get { return allowUoWithFinal; }
        set
        {
            // The table is touched only when the value actually changes. Turning the option on
            // gives vowel group 4 the final groups 1 and 2; turning it off leaves that group with
            // no finals at all.
            if (allowUoWithFinal != value) {
                allowUoWithFinal = value;
                if (allowUoWithFinal) {
                    vowelFinals[4] = new int[] { 1, 2 };
                }
                else {
                    vowelFinals[4] = new int[0];
                }
            }
        }
    }

    /// <summary>
    /// SetVowels must run here, because IsStrippedVowel and the stripped-combination checks read
    /// strippedVowels.
    /// </summary>
    public SyllableRules(string[][] initials, string[][] vowels, string[][] finals, int[][] initialVowels, int[][] vowelFinals)
    {
        this.initials = initials;
        this.SetVowels(vowels);
        this.finals = finals;
        this.initialVowels = initialVowels;
        this.vowelFinals = vowelFinals;
    }

    /// <summary>
    /// Each stripped spelling is kept once per group. Two vowels that differ only by tone or
    /// modifier therefore produce a single entry.
    /// </summary>
    private void SetVowels(string[][] groups)
    {
        vowels = groups;
        strippedVowels = new string[vowels.Length][];
        for (int i = 0; i < vowels.Length; i++) {
            List<string> stripped = new List<string>();
            string plain;
            foreach (string vowel in vowels[i]) {
                plain = VietnameseChars.StripMarks(vowel);
                if (!stripped.Contains(plain)) {
                    stripped.Add(plain);
                }
            }
            strippedVowels[i] = stripped.ToArray();
        }
    }

    /// <summary>
    /// Adds initial to the group of sameAs and re-sorts that group. Nothing happens if initial is
    /// already in any group or if sameAs is in none. The IsInitial check also keeps
    /// initialAliases.Add from meeting a duplicate key.
    /// </summary>
    public void AddInitial(string initial, string sameAs)
    {
        if (IsInitial(initial)) {
            return;
        }
        int group = FindInitial(sameAs);
        if (group < 0) {
            return;
        }
        string[] items = new string[initials[group].Length + 1];
        initials[group].CopyTo(items, 0);
        items[items.Length - 1] = initial;
        Array.Sort(items);
        initials[group] = items;
        initialAliases.Add(initial, sameAs);
    }

    /// <summary>
    /// Works like AddInitial but for finals, and records no alias; only initial aliases are read,
    /// by the gi checks.
    /// </summary>
    public void AddFinal(string final, string sameAs)
    {
        if (ContainsInGroups(finals, final)) {
            return;
        }
        int group = FindFinal(sameAs);
        if (group < 0) {
            return;
        }
        string[] items = new string[finals[group].Length + 1];
        finals[group].CopyTo(items, 0);
        items[items.Length - 1] = final;
        Array.Sort(items);
        finals[group] = items;
    }

    /// <summary>
    /// Removes one occurrence of initial from its group and drops any alias recorded for it. An
    /// unknown initial is ignored.
    /// </summary>
    public void RemoveInitial(string initial)
    {
        int group = FindInitial(initial);
        if (group < 0) {
            return;
        }
        List<string> items = new List<string>();
        items.AddRange(initials[group]);
        items.Remove(initial);
        initials[group] = items.ToArray();
        initialAliases.Remove(initial);
    }

    public void RemoveFinal(string final)
    {
        int group = FindFinal(final);
        if (group < 0) {
            return;
        }
        List<string> items = new List<string>();
        items.AddRange(finals[group]);
        items.Remove(final);
        finals[group] = items.ToArray();
    }

    public void ClearCustomWords()
    {
        customFinals.Clear();
    }

    /// <summary>
    /// Splits word at its first character that is not a base vowel: the part before it becomes the
    /// key and the rest becomes a final allowed after it. For "oong" the split falls at index 2,
    /// giving vowel "oo" and final "ng". A word made only of base vowels adds nothing. A word
    /// starting with a consonant is filed under an empty vowel. Repeated words are appended again.
    /// </summary>
    public void AddCustomWord(string word)
    {
        for (int i = 0; i < word.Length; i++) {
            if (!VietnameseChars.IsBaseVowel(word[i]))
            {
                string vowel = word.Remove(i);
                string final = word.Substring(i);
                if (!customFinals.ContainsKey(vowel)) {
                    customFinals.Add(vowel, new List<string>());
                }
                customFinals[vowel].Add(final);
                return;
            }
        }
    }

    /// <summary>
    /// Returns the index of the first group that holds item, or -1. This index is the number the
    /// pairing tables refer to.
    /// </summary>
    static int FindGroup(string[][] groups, string item)
    {
        for (int i = 0; i < groups.Length; i++) {
            if (groups[i].Has(item)) {
                return i;
            }
        }
        return -1;
    }

    static bool ContainsInGroups(string[][] groups, string item)
    {
        for (int i = 0; i < groups.Length; i++) {
            if (groups[i].Has(item)) {
                return true;
            }
        }
        return false;
    }

    int FindInitial(string initial)
    {
        return SyllableRules.FindGroup(initials, initial);
    }

    int FindVowel(string vowel)
    {
        return SyllableRules.FindGroup(vowels, vowel);
    }

    int FindFinal(string final)
    {
        return SyllableRules.FindGroup(finals, final);
    }

    public bool IsInitial(string initial)
    {
        return ContainsInGroups(initials, initial);
    }

    public bool IsVowel(string vowel)
    {
        // A string longer than MaxVowelLength (3) cannot be a vowel, so the group search is
        // skipped.
        if (vowel.Length > VietnameseChars.MaxVowelLength) {
            return false;
        }
        return FindVowel(vowel) >= 0;
    }

    public bool IsStrippedVowel(string vowel)
    {
        if (vowel.Length > VietnameseChars.MaxVowelLength) {
            return false;
        }
        // A single letter passes when it is one of a, e, i, o, u or y, without consulting the
        // groups.
        if (vowel.Length == 1) {
            return VietnameseChars.IsPlainVowel(vowel[0]);
        }
        foreach (string[] group in strippedVowels) {
            if (group.Has(vowel)) {
                return true;
            }
        }
        return false;
    }

    public bool IsFinal(string final)
    {
        return ContainsInGroups(finals, final) || this.IsCustomFinal(final);
    }

    /// <summary>
    /// True when the final appears in any vowel's custom list, whichever vowel that is.
    /// </summary>
    bool IsCustomFinal(string final)
    {
        foreach (KeyValuePair<string, List<string>> pair in customFinals) {
            if (pair.Value.Contains(final)) {
                return true;
            }
        }
        return false;
    }

    /// <summary>
    /// Both parts must belong to a group, and the vowel's group index must be listed for the
    /// initial's group. An unknown part gives false.
    /// </summary>
    public bool CanCombineInitialVowel(string initial, string vowel)
    {
        int initialGroup = FindInitial(initial);
        if (initialGroup >= 0) {
            int vowelGroup = FindVowel(vowel);
            if (vowelGroup >= 0) {
                return initialVowels[initialGroup].Has(vowelGroup);
            }
        }
        return false;
    }

    /// <summary>
    /// Compares vowel against the stripped forms of each vowel group allowed after the initial, so
    /// an unmarked vowel can still match.
    /// </summary>
    public bool CanCombineInitialStrippedVowel(string initial, string vowel)
    {
        int initialGroup = FindInitial(initial);
        if (initialGroup < 0) {
            return false;
        }
        foreach (int vowelGroup in initialVowels[initialGroup])
        {
            if (strippedVowels[vowelGroup].Has(vowel)) {
                return true;
            }
        }
        return false;
    }

    public bool CanCombineVowelFinal(string vowel, string final)
    {
        // Custom finals for this exact vowel are accepted first, even when the vowel or the final
        // is in no group.
        if (customFinals.ContainsKey(vowel) && customFinals[vowel].Contains(final)) {
            return true;
        }
        int vowelGroup = FindVowel(vowel);
        if (vowelGroup >= 0) {
            int finalGroup = FindFinal(final);
            if (finalGroup >= 0) {
                return vowelFinals[vowelGroup].Has(finalGroup);
            }
        }
        return false;
    }

    public bool CanCombineVowelFinal(string initial, string vowel, string final)
    {
        // After "gi", or after an initial added as its alias, a vowel "ê" is judged as "iê". For
        // example, gi + ê + ng is checked as iê + ng.
        if (vowel == "ê" && (initial == "gi" || initialAliases.ContainsKey(initial) && initialAliases[initial] == "gi")) {
            return this.CanCombineVowelFinal("iê", final);
        }
        return this.CanCombineVowelFinal(vowel, final);
    }

    /// <summary>
    /// True when some final the vowel may take starts with finalPrefix, so a final can pass before
    /// it is complete. For example, "n" passes for a vowel whose groups include "ng". Custom finals
    /// are tried first.
    /// </summary>
    public bool CanStartFinal(string vowel, string finalPrefix)
    {
        if (customFinals.ContainsKey(vowel) && customFinals[vowel].Exists(f => f.StartsWith(finalPrefix))) {
            return true;
        }
        int vowelGroup = FindVowel(vowel);
        if (vowelGroup >= 0) {
            foreach (int finalGroup in vowelFinals[vowelGroup]) {
                foreach (string final in finals[finalGroup]) {
                    if (final.StartsWith(finalPrefix)) {
                        return true;
                    }
                }
            }
        }
        return false;
    }

    public bool CanStartFinal(string initial, string vowel, string finalPrefix)
    {
        if (vowel == "ê" && (initial == "gi" || initialAliases.ContainsKey(initial) && initialAliases[initial] == "gi")) {
            return this.CanStartFinal("iê", finalPrefix);
        }
        return this.CanStartFinal(vowel, finalPrefix);
    }

    /// <summary>
    /// Accepts when any vowel group whose stripped forms include vowel may take the final's group.
    /// The final's group is looked up once, before the loop.
    /// </summary>
    public bool CanCombineStrippedVowelFinal(string vowel, string final)
    {
        if (customFinals.ContainsKey(vowel) && customFinals[vowel].Contains(final)) {
            return true;
        }
        int finalGroup = FindFinal(final);
        for (int i = 0; i < strippedVowels.Length; i++) {
            if (strippedVowels[i].Has(vowel) && vowelFinals[i].Has(finalGroup)) {
                return true;
            }
        }
        return false;
    }

    /// <summary>
    /// A null initial or final means that part is absent. With neither, only the vowel is checked.
    /// With one of them, only the pair that exists is checked, and the gi rule is not applied. With
    /// both, the initial-vowel pair is checked first and then the vowel-final pair with the gi
    /// rule.
    /// </summary>
    public bool IsValidSyllable(string initial, string vowel, string final)
    {
        if (initial == null && final == null) {
            return this.IsVowel(vowel);
        }
        if (initial == null) {
            return this.CanCombineVowelFinal(vowel, final);
        }
        if (final == null) {
            return CanCombineInitialVowel(initial, vowel);
        }
        return CanCombineInitialVowel(initial, vowel) && this.CanCombineVowelFinal(initial, vowel, final);
    }

    /// <summary>
    /// Uses the same case split as IsValidSyllable, but the final may be only its opening letters.
    /// </summary>
    public bool IsValidSyllablePrefix(string initial, string vowel, string finalPrefix)
    {
        if (initial == null && finalPrefix == null) {
            return this.IsVowel(vowel);
        }
        if (initial == null) {
            return this.CanStartFinal(vowel, finalPrefix);
        }
        if (finalPrefix == null) {
            return CanCombineInitialVowel(initial, vowel);
        }
        return CanCombineInitialVowel(initial, vowel) && this.CanStartFinal(initial, vowel, finalPrefix);
    }

    /// <summary>
    /// Replaces all custom words. The text is split on single spaces and pieces shorter than two
    /// characters are skipped, so empty pieces from repeated spaces drop out.
    /// </summary>
    public void SetCustomWords(string words)
    {
        this.ClearCustomWords();
        if (string.IsNullOrEmpty(words)) {
            return;
        }
        foreach (string word in words.Split(' ')) {
            if (word.Length >= 2) {
                this.AddCustomWord(word);
            }
        }
    }
}
}
