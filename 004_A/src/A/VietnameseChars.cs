/*
 * Character tables and lookups for Vietnamese letters. They classify vowels and consonants; read,
 * add and remove tones; remove modifiers such as the circumflex, breve, horn and the bar of đ; and
 * strip all marks. Most lookups find a character's index in one string and read the same or a
 * derived index in a paired string. Several of them retry with char.ToLower when the direct lookup
 * fails, then upper-case the result. Paired strings must therefore keep matching lengths and the
 * same letter order.
 */
namespace A
{
using System;
using System.Collections.Generic;
using System.Linq;
using MineLor;

public static class VietnameseChars
{
    /// <summary>
    /// Order matters here: ApplyTone and RemoveTone treat index i as the block of five toned forms
    /// starting at position i*5.
    /// </summary>
    const string BaseVowels = "aâăeêioôơuưy";
    const string PlainVowels = "aeiouy";
    const string AllVowels = "aáàảãạâấầẩẫậăắằẳẵặeéèẻẽẹêếềểễệiíìỉĩịoóòỏõọôốồổỗộơớờởỡợuúùủũụưứừửữựyýỳỷỹỵ";
    /// <summary>
    /// Holds five forms per base vowel, in the Tone order Sac, Huyen, Hoi, Nga, Nang. That ordering
    /// is why GetTone can use index % 5.
    /// </summary>
    const string TonedVowels = "áàảãạấầẩẫậắằẳẵặéèẻẽẹếềểễệíìỉĩịóòỏõọốồổỗộớờởỡợúùủũụứừửữựýỳỷỹỵ";
    const string MarkedVowels = "áàảãạâấầẩẫậăắằẳẵặéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵ";
    const string MarkedChars = "áàảãạâấầẩẫậăắằẳẵặéèẻẽẹêếềểễệíìỉĩịóòỏõọôốồổỗộơớờởỡợúùủũụưứừửữựýỳỷỹỵđ";
    /// <summary>
    /// Has the same length as MarkedChars, and each letter is the bare form of the character at the
    /// same index. For example, ậ maps to a and đ maps to d.
    /// </summary>
    const string StrippedChars = "aaaaaaaaaaaaaaaaaeeeeeeeeeeeiiiiiooooooooooooooooouuuuuuuuuuuyyyyyd";
    /// <summary>
    /// Paired index by index with UnmodifiedTonedVowels: ấ maps to á, ớ to ó and ự to ụ.
    /// </summary>
    const string ModifiedTonedVowels = "ấầẩẫậắằẳẵặếềểễệốồổỗộớờởỡợứừửữự";
    const string UnmodifiedTonedVowels = "áàảãạáàảãạéèẻẽẹóòỏõọóòỏõọúùủũụ";
    /// <summary>
    /// Paired with UnmodifiedLetters: â and ă map to a, ê to e, ô and ơ to o, ư to u, and đ to d.
    /// </summary>
    const string ModifiedLetters = "âăêôơưđ";
    const string UnmodifiedLetters = "aaeooud";
    const string ModifiedVowels = "âăêôơư";
    const string Consonants = "bcdđfghjklmnpqrstvwxz";

    /// <summary>
    /// SyllableRules.IsVowel and IsStrippedVowel reject longer strings before searching.
    /// </summary>
    public const int MaxVowelLength = 3;
    /// <summary>
    /// Maps alternate initial spellings to the initial they stand for, such as "z" to "d" and "w"
    /// to "qu".
    /// </summary>
    public static readonly Dictionary<string, string> InitialAliases = new Dictionary<string, string>()
    {
        {"dz", "d"},
        {"z", "d"},
        {"f", "ph"},
        {"j", "gi"},
        {"w", "qu"}
    };

    static readonly string[] StopFinals = new string[] { "c", "ch", "p", "t" };
    /// <summary>
    /// RequiresFinal returns true only for these exact strings.
    /// </summary>
    static readonly string[] FinalRequiredVowels = new string[] {
        "â",
        "ă",
        "iê",
        "oă",
        "oo",
        "uâ",
        "uô",
        "ươ",
        "uyê",
        "yê",
    };

    static readonly string[] VowelClusters = new string[] {
        "ai", 
        "ao", 
        "au", 
        "ay", 
        "eo",
        "eu", 
        "ia", 
        "ie",  
        "ieu", 
        "iu", 
        "oa", 
        "oai",  
        "oao",
        "oay", 
        "oe", 
        "oeo", 
        "oi", 
        "oo", 
        "ua", 
        "uay",   
        "ue",    
        "ui",   
        "uo",    
        "uoi",    
        "uou",  
        "uu",    
        "uy",    
        "uya",   
        "uye",   
        "uyu",   
        "ye", 
        "yeu",    
    };

    public static bool IsPlainVowel(char c)
    {
        return PlainVowels.IndexOf(c) >= 0;
    }

    public static bool IsVowel(char c)
    {
        return AllVowels.IndexOf(c) >= 0;
    }

    public static bool IsBaseVowel(char c)
    {
        return BaseVowels.IndexOf(char.ToLower(c)) >= 0;
    }

    public static bool IsConsonant(char c)
    {
        return Consonants.IndexOf(c) >= 0;
    }

    public static bool RequiresFinal(string vowel)
    {
        return FinalRequiredVowels.Has(vowel);
    }

    public static bool IsStopFinal(string final)
    {
        return StopFinals.Has(final);
    }

    /// <summary>
    /// Maps a toned vowel of either case to its Tone by position. á gives 0 (Sac). ợ sits at index
    /// 44, so it gives 44 % 5 = 4 (Nang). Any other character gives Tone.None.
    /// </summary>
    public static Tone GetTone(char c)
    {
        int index = TonedVowels.IndexOf(char.ToLower(c));
        if (index >= 0) {
            return (Tone)(index % 5);
        }
        return Tone.None;
    }

    /// <summary>
    /// For a base vowel, picks the toned form at index*5 + tone. ê is index 4, so Hoi (2) gives
    /// position 22, which is ể. An upper-case base vowel gets an upper-case result. A character
    /// that is not a base vowel returns '\0', while Tone.None returns the input unchanged.
    /// </summary>
    public static char ApplyTone(char c, Tone tone)
    {
        if (tone == Tone.None) {
            return c;
        }
        int index = BaseVowels.IndexOf(c);
        if (index >= 0) {
            return "áàảãạấầẩẫậắằẳẵặéèẻẽẹếềểễệíìỉĩịóòỏõọốồổỗộớờởỡợúùủũụứừửữựýỳỷỹỵ"[index * 5 + (int)tone];
        }
        index = BaseVowels.IndexOf(char.ToLower(c));
        if (index >= 0) {
            return char.ToUpper("áàảãạấầẩẫậắằẳẵặéèẻẽẹếềểễệíìỉĩịóòỏõọốồổỗộớờởỡợúùủũụứừửữựýỳỷỹỵ"[index * 5 + (int)tone]);
        }
        return '\0';
    }

    /// <summary>
    /// Reverses ApplyTone by dividing the position by five: ể at 22 gives 22 / 5 = 4, which is ê.
    /// Modifiers are kept, and untoned characters come back unchanged.
    /// </summary>
    public static char RemoveTone(char c)
    {
        int index = "áàảãạấầẩẫậắằẳẵặéèẻẽẹếềểễệíìỉĩịóòỏõọốồổỗộớờởỡợúùủũụứừửữựýỳỷỹỵ".IndexOf(c);
        if (index >= 0) {
            return BaseVowels[index / 5];
        }
        index = "áàảãạấầẩẫậắằẳẵặéèẻẽẹếềểễệíìỉĩịóòỏõọốồổỗộớờởỡợúùủũụứừửữựýỳỷỹỵ".IndexOf(char.ToLower(c));
        if (index >= 0) {
            return char.ToUpper(BaseVowels[index / 5]);
        }
        return c;
    }

    /// <summary>
    /// Only untoned modified letters and đ are mapped. A toned letter such as ấ is not in the table
    /// and is returned as it is.
    /// </summary>
    public static char RemoveModifier(char c)
    {
        int index = ModifiedLetters.IndexOf(c);
        if (index >= 0) {
            c = UnmodifiedLetters[index];
        }
        else {
            index = ModifiedLetters.IndexOf(char.ToLower(c));
            if (index >= 0) {
                c = char.ToUpper(UnmodifiedLetters[index]);
            }
        }
        return c;
    }

    /// <summary>
    /// Toned counterpart of RemoveModifier: ậ becomes ạ. Unlike RemoveModifier, a character outside
    /// the table yields '\0'.
    /// </summary>
    public static char RemoveModifierKeepTone(char c)
    {
        int index = ModifiedTonedVowels.IndexOf(c);
        if (index >= 0) {
            return UnmodifiedTonedVowels[index];
        }
        index = ModifiedTonedVowels.IndexOf(char.ToLower(c));
        if (index >= 0) {
            return char.ToUpper(UnmodifiedTonedVowels[index]);
        }
        return '\0';
    }

    /// <summary>
    /// Characters are compared as they are, with no case folding, so only lower-case untoned
    /// letters from the modified set match. Returns -1 when none is found.
    /// </summary>
    public static int LastModifiedIndex(string text)
    {
        for (int i = text.Length - 1; i >= 0; i--) {
            if (ModifiedLetters.IndexOf(text[i]) >= 0) {
                return i;
            }
        }
        return -1;
    }

    public static bool IsModifiedVowel(char c)
    {
        return ModifiedVowels.IndexOf(c) >= 0;
    }

    /// <summary>
    /// Returns the highest index holding a lower-case toned vowel, or -1 when there is none.
    /// </summary>
    public static int LastTonedIndex(string text)
    {
        for (int i = text.Length - 1; i >= 0; i--) {
            if (TonedVowels.IndexOf(text[i]) >= 0) {
                return i;
            }
        }
        return -1;
    }

    /// <summary>
    /// Removes tone and modifier together, so ặ becomes a and Đ becomes D. Any other character is
    /// returned as it is.
    /// </summary>
    public static char StripMarks(char c)
    {
        int index = MarkedChars.IndexOf(c);
        if (index >= 0) {
            return StrippedChars[index];
        }
        index = MarkedChars.IndexOf(char.ToLower(c));
        if (index >= 0) {
            return char.ToUpper(StrippedChars[index]);
        }
        return c;
    }

    /// <summary>
    /// Applies the character form at each position, so length and case are preserved.
    /// </summary>
    public static string StripMarks(string text)
    {
        char[] chars = text.ToCharArray();
        for (int i = 0; i < chars.Length; i++) {
            chars[i] = VietnameseChars.StripMarks(chars[i]);
        }
        return new string(chars);
    }

    public static bool HasMarks(string text)
    {
        return text.Any(c => VietnameseChars.IsMarked(c));
    }

    public static bool IsMarked(char c)
    {
        return MarkedChars.IndexOf(char.ToLower(c)) >= 0;
    }

    /// <summary>
    /// Copies upper case from pattern onto text, position by position, up to the shorter of the two
    /// lengths. Lower-case pattern letters leave text as it was, so "Ab" over "xyz" gives "Xyz".
    /// </summary>
    public static string MatchCase(string pattern, string text)
    {
        char[] chars = text.ToCharArray();
        for (int i = 0, count = Math.Min(pattern.Length, text.Length); i < count; i++) {
            if (char.IsUpper(pattern[i])) chars[i] = char.ToUpper(text[i]);
        }
        return new string(chars);
    }
}
}
