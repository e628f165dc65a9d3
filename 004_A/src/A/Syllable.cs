/*
 * Holds one Vietnamese syllable as it is typed and splits it into an initial consonant run, a
 * vowel middle and a final consonant run, with an optional tone and an optional vowel modifier
 * (the sign). Three buffers run in parallel: Letters keeps the shown text with its case,
 * LowerLetters keeps the same text in lower case and is what all parsing reads, and raw keeps the
 * keys as typed. Parse and Append derive the whole split again through SyllableRules, while
 * SetPending followed by CommitPending grows it by one key. The tone, mark and replace methods
 * edit letters in place and lower ModifiedPosition to the earliest index they change. Callers
 * clear that position and the CanGoiXuLyKyTu flag with ResetModification before the next key.
 */
namespace A
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using MineLor;

    public sealed class Syllable
    {
        /// <summary>
        /// Maps a toneless vowel middle to the same middle with a horn or breve added, for example
        /// "a" to "ă" and "uơ" to "ươ". Each Remove map turns a marked middle back into plain
        /// letters. The static constructor fills all eight maps once.
        /// </summary>
        private static readonly Dictionary<string, string> hornOrBreveMap;
        private static readonly Dictionary<string, string> hornOrBreveRemoveMap;
        private static readonly Dictionary<string, string> hornMap;
        private static readonly Dictionary<string, string> hornRemoveMap;
        private static readonly Dictionary<string, string> circumflexMap;
        private static readonly Dictionary<string, string> circumflexRemoveMap;
        private static readonly Dictionary<string, string> oCircumflexMap;
        private static readonly Dictionary<string, string> oCircumflexRemoveMap;
        /// <summary>
        /// Middles whose tone goes on the second vowel instead of the first when
        /// UseAlternativeTonePlacing is on; GetTonePosition reads this list.
        /// </summary>
        private static readonly string[] alternativeToneMiddles = new string[] { "oa", "oe", "uy" };
        /// <summary>
        /// Letters and LowerLetters always have the same length and index the same letter at each
        /// position. SetLetter writes both so the case of each shown letter is kept.
        /// </summary>
        public readonly StringBuilder Letters = new StringBuilder();
        public readonly StringBuilder LowerLetters = new StringBuilder();
        /// <summary>
        /// Keys as typed, before any transformation. Restore, IsTransformed, ApplyW and Backspace
        /// read it.
        /// </summary>
        private readonly StringBuilder raw = new StringBuilder();
        private readonly SyllableRules rules;
        /// <summary>
        /// Key stored by SetPending; CommitPending appends it to Letters and LowerLetters.
        /// </summary>
        private char pendingRaw;
        private char pendingLower;
        /// <summary>
        /// Part that the last accepted letter belongs to. It decides which stage of Append parses
        /// again and how CommitPending treats the next letter.
        /// </summary>
        private Choice region;
        /// <summary>
        /// The three lengths cover the buffers in order: the initial starts at 0, the middle at
        /// InitialLength and the final at InitialLength + MiddleLength.
        /// </summary>
        private int initialLength;
        private int finalLength;
        private int middleLength;
        /// <summary>
        /// Buffer index of the letter carrying the vowel modifier, or -1. When it is set, the tone
        /// is placed on this same letter.
        /// </summary>
        private int signPosition;
        /// <summary>
        /// Buffer index of the letter carrying the tone, or -1 when Tone is None.
        /// </summary>
        private int tonePosition;
        private Tone tone;
        /// <summary>
        /// The toned letter with its tone removed, or '\0' when there is no tone. It is needed to
        /// put the plain letter back when the tone moves or is cleared.
        /// </summary>
        private char accentedLetter;
        /// <summary>
        /// Count of trailing letters outside the valid parse. Once it is positive, Append only
        /// stores new letters and parses nothing.
        /// </summary>
        private int invalidLength;
        private bool useAlternativeTonePlacing;
        /// <summary>
        /// Lowest buffer index changed since the last ResetModification, or -1 when nothing
        /// changed.
        /// </summary>
        private int modifiedPosition;
        /// <summary>
        /// Set to true by operations that leave the key unhandled or that remove a mark, and set to
        /// false by ResetModification.
        /// </summary>
        private bool canGoiXuLyKyTu;

        private Syllable()
        {
        }

        /// <summary>
        /// Reset puts the region at Initial and the sign and tone positions at -1, so the first
        /// letter is parsed as a possible initial.
        /// </summary>
        public Syllable(SyllableRules rules)
        {
            this.rules = rules;
            this.Reset();
        }

        public Syllable(SyllableRules rules, string text) : this(rules)
        {
            // A space ends a syllable, so text that holds one is rejected with ArgumentException.
            if (text.IndexOf(' ') >= 0)
            {
                throw new ArgumentException();
            }
            this.Parse(text);
        }

        static Syllable()
        {
            // CreateMap pairs the n-th space-separated key with the n-th value. A key listed twice
            // would make Dictionary.Add throw during type initialization.
            hornOrBreveMap = CreateMap("a â u o ô oa oi ôi ua ui uo ưo uô uơ uu uoi ưoi uơi uôi uou", "ă ă ư ơ ơ oă ơi ơi ưa ưi uơ ươ uơ ươ ưu ươi ươi ươi ươi ươu");
            hornOrBreveRemoveMap = CreateMap("ă ư ơ oă ơi uơ ưo ươ ưa ưi ưu ươi ưoi uơi ươu", "a u o oa oi uo uo uo ua ui uu uoi uoi uoi uou");
            hornMap = CreateMap("â u o ô oi ôi ua ui uo ưo uô uơ uu uoi ưoi uơi uôi uou", "ă ư ơ ơ ơi ơi ưa ưi uơ ươ uơ ươ ưu ươi ươi ươi ươi ươu");
            hornRemoveMap = CreateMap("ư ơ ơi uơ ưo ươ ưa ưi ưu ươi ưoi uơi ươu", "u o oi uo uo uo ua ui uu uoi uoi uoi uou");
            circumflexMap = CreateMap("a ă e o ơ au ay eu ie oi ơi ua ue uo uơ ươ ieu uay uoi ươi ưoi uơi uye ye yeu", "â â ê ô ô âu ây êu iê ôi ôi uâ uê uô uô uô iêu uây uôi uôi uôi uôi uyê yê yêu");
            circumflexRemoveMap = CreateMap("â ê ô âu ây êu iê ôi uâ uê uô iêu uây uôi uyê yê yêu", "a e o au ay eu ie oi ua ue uo ieu uay uoi uye ye yeu");
            oCircumflexMap = CreateMap("o ơ oi ơi uo uơ ươ uoi ươi ưoi uơi", "ô ô ôi ôi uô uô uô uôi uôi uôi uôi");
            oCircumflexRemoveMap = CreateMap("ô ôi uô uôi", "o oi uo uoi");
        }

        /// <summary>
        /// Clears the buffers and all parse state, then parses the text with recordRaw true, so raw
        /// equals the text afterwards.
        /// </summary>
        public void Parse(string text)
        {
            this.Reset();
            this.raw.Length = 0;
            this.Letters.Length = 0;
            this.LowerLetters.Length = 0;
            this.Append(text, true);
        }

        /// <summary>
        /// Adds text to the buffers and parses again from the current region onward. The letters
        /// already held in that region are put in front of the new text, so they are matched
        /// together with it. Each stage takes the longest run of consonants or vowels and keeps it
        /// if the rules accept it. Otherwise it falls back to the longest accepted prefix and
        /// counts the rest as invalid. A stage that runs sets parsed, which makes the next stage
        /// run too.
        /// </summary>
        public void Append(string text, bool recordRaw)
        {
            string rest = text.ToLower();
            if (recordRaw)
            {
                this.raw.Append(text);
            }
            this.Letters.Append(text);
            this.LowerLetters.Append(rest);
            // Once any letter is invalid, later letters are only stored; they are never matched.
            if (this.InvalidLength > 0)
            {
                return;
            }
            bool parsed = false;
            string initial;
            if (this.region == Choice.Initial)
            {
                int length;
                if (this.InitialLength > 0)
                {
                    // Putting the held initial back in front lets "n" followed by "g" be judged as
                    // the two-letter run "ng".
                    rest = this.GetInitial() + rest;
                }
                this.initialLength = 0;
                // 'u' counts as a vowel, so the consonant run would stop at "q"; "qu" is therefore
                // taken whole as the initial.
                if (rest.StartsWith("qu"))
                {
                    initial = "qu";
                }
                else
                {
                    initial = Syllable.TakeWhile(rest, VietnameseChars.IsConsonant);
                }
                if (initial.Length > 0)
                {
                    this.region = Choice.Initial;
                    if (this.rules.IsInitial(initial))
                    {
                        this.initialLength = initial.Length;
                    }
                    else
                    {
                        // Falls back to the longest accepted prefix. For example, with a run of
                        // three consonants where only the first two are accepted, initialLength
                        // becomes 2.
                        for (length = initial.Length - 1; length >= 1; length--)
                        {
                            if (this.rules.IsInitial(initial.Substring(0, length)))
                            {
                                this.initialLength = length;
                                break;
                            }
                        }
                        // Everything after the accepted prefix is invalid, the vowels included.
                        // The method returns here, so the middle and final stages do not run.
                        this.invalidLength = this.Letters.Length - this.InitialLength;
                        return;
                    }
                }
                // parsed forces the middle stage to run even though the region is still Initial.
                rest = rest.Substring(this.InitialLength);
                parsed = true;
            }
            else
            {
                // Once past the initial, it is read back from the buffer instead of being matched
                // again.
                initial = this.GetInitial();
            }
            if (this.InvalidLength > 0)
            {
                return;
            }
            string middle;
            bool hasMarks = false;
            if (parsed || this.region == Choice.Middle)
            {
                if (this.MiddleLength > 0)
                {
                    // GetMiddle returns the middle without its tone, so the run checked here holds
                    // the untoned held vowels plus the new text.
                    rest = this.GetMiddle() + rest;
                }
                this.middleLength = 0;
                middle = Syllable.TakeWhile(rest, VietnameseChars.IsVowel);
                if (middle.Length > 0)
                {
                    // An 'i' that follows "g" and comes before another vowel joins the initial.
                    // For example, "gia" becomes initial "gi" and middle "a", but only if the
                    // rules accept "gi". rest is cut by one letter as well to stay in step with
                    // middle.
                    if (middle.Length > 1 && middle[0] == 'i' && initial == "g" && this.rules.IsInitial("gi"))
                    {
                        initial = "gi";
                        this.initialLength = initial.Length;
                        middle = middle.Substring(1);
                        rest = rest.Substring(1);
                    }
                    // The tone is removed from this copy so the rule checks see the untoned vowel;
                    // the tone itself is recorded further down.
                    int tonedIndex = VietnameseChars.LastTonedIndex(middle);
                    if (tonedIndex >= 0)
                    {
                        char[] chars = middle.ToCharArray();
                        chars[tonedIndex] = VietnameseChars.RemoveTone(chars[tonedIndex]);
                        middle = new string(chars);
                    }
                    // hasMarks chooses between the rule checks for marked vowels and the ones for
                    // stripped vowels, here and in the final stage.
                    hasMarks = tonedIndex >= 0 || VietnameseChars.HasMarks(middle);
                    // With an initial present, the middle is judged together with it.
                    if (this.InitialLength > 0)
                    {
                        Func<string, string, bool> isValidMiddle;
                        if (hasMarks)
                        {
                            isValidMiddle = this.rules.CanCombineInitialVowel;
                        }
                        else
                        {
                            isValidMiddle = this.rules.CanCombineInitialStrippedVowel;
                        }
                        if (isValidMiddle(initial, middle))
                        {
                            this.middleLength = middle.Length;
                        }
                        else
                        {
                            // If no prefix is accepted, middleLength stays 0 and invalidLength is
                            // not set here; the check at the end of the method then counts the
                            // leftover letters.
                            for (int length = middle.Length - 1; length >= 1; length--)
                            {
                                if (isValidMiddle(initial, middle.Substring(0, length)))
                                {
                                    this.middleLength = length;
                                    this.invalidLength = this.Letters.Length - this.InitialLength - this.MiddleLength;
                                    break;
                                }
                            }
                        }
                    }
                    else
                    {
                        Func<string, bool> isValidAlone;
                        if (hasMarks)
                        {
                            isValidAlone = this.rules.IsVowel;
                        }
                        else
                        {
                            isValidAlone = this.rules.IsStrippedVowel;
                        }
                        if (isValidAlone(middle))
                        {
                            this.middleLength = middle.Length;
                        }
                        else
                        {
                            for (int length = middle.Length - 1; length >= 1; length--)
                            {
                                if (isValidAlone(middle.Substring(0, length)))
                                {
                                    this.middleLength = length;
                                    this.invalidLength = this.Letters.Length - this.InitialLength - this.MiddleLength;
                                    break;
                                }
                            }
                        }
                    }
                    // The region only moves to Middle when at least one vowel was accepted.
                    if (this.MiddleLength > 0)
                    {
                        this.region = Choice.Middle;
                    }
                    if (tonedIndex >= 0)
                    {
                        // The tone index is converted from an index in middle to an index in the
                        // buffers. The tone is read from LowerLetters, which still holds the toned
                        // letter.
                        this.tonePosition = tonedIndex + this.InitialLength;
                        this.tone = VietnameseChars.GetTone(this.LowerLetters[this.TonePosition]);
                        this.accentedLetter = middle[tonedIndex];
                        // A toned letter that is not a plain vowel also carries the modifier, so
                        // sign and tone share that position.
                        if (!VietnameseChars.IsPlainVowel(this.AccentedLetter))
                        {
                            this.signPosition = this.TonePosition;
                        }
                    }
                    else
                    {
                        int markIndex = VietnameseChars.LastModifiedIndex(middle);
                        // Without a tone, the sign comes from the last modified vowel, but only if
                        // that vowel lies inside the accepted middle.
                        if (markIndex >= 0 && markIndex < this.MiddleLength)
                        {
                            this.signPosition = this.InitialLength + markIndex;
                        }
                    }
                    rest = rest.Substring(this.MiddleLength);
                    parsed = true;
                }
            }
            else
            {
                // When the middle stage did not run, middle and hasMarks are rebuilt from the
                // stored state for the final-stage checks.
                middle = this.GetMiddle();
                hasMarks = this.TonePosition >= 0 || VietnameseChars.HasMarks(middle);
            }
            if (this.InvalidLength > 0)
            {
                return;
            }
            if (parsed || this.region == Choice.Final)
            {
                if (this.FinalLength > 0)
                {
                    rest = this.GetFinal() + rest;
                }
                this.finalLength = 0;
                string finalPart = Syllable.TakeWhile(rest, VietnameseChars.IsConsonant);
                if (finalPart.Length > 0)
                {
                    // With marks, the final is judged with the initial and the middle; without
                    // marks, only the stripped middle is passed with it.
                    if (hasMarks)
                    {
                        if (this.rules.CanCombineVowelFinal(initial, middle, finalPart))
                        {
                            this.finalLength = finalPart.Length;
                        }
                        else
                        {
                            for (int length = finalPart.Length - 1; length >= 1; length--)
                            {
                                if (this.rules.CanCombineVowelFinal(initial, middle, finalPart.Substring(0, length)))
                                {
                                    this.finalLength = length;
                                    this.invalidLength = this.Letters.Length - (this.InitialLength + this.MiddleLength + this.FinalLength);
                                    break;
                                }
                            }
                        }
                    }
                    else if (this.rules.CanCombineStrippedVowelFinal(middle, finalPart))
                    {
                        this.finalLength = finalPart.Length;
                    }
                    else
                    {
                        for (int length = finalPart.Length - 1; length >= 1; length--)
                        {
                            if (this.rules.CanCombineStrippedVowelFinal(middle, finalPart.Substring(0, length)))
                            {
                                this.finalLength = length;
                                this.invalidLength = this.Letters.Length - (this.InitialLength + this.MiddleLength + this.FinalLength);
                                break;
                            }
                        }
                    }
                    if (this.FinalLength > 0)
                    {
                        this.region = Choice.Final;
                    }
                }
            }
            // Any letters past the three parts are invalid. For example, "an" followed by "a"
            // leaves the final stage with "n" accepted: three letters against 0 + 1 + 1, so
            // invalidLength is 1.
            if (this.Letters.Length > this.InitialLength + this.MiddleLength + this.FinalLength)
            {
                this.invalidLength = this.Letters.Length - (this.InitialLength + this.MiddleLength + this.FinalLength);
            }
        }

        /// <summary>
        /// Returns the longest prefix whose characters all satisfy the predicate. The result is
        /// empty when the first character fails and is the whole text when none fails, which
        /// includes empty text.
        /// </summary>
        private static string TakeWhile(string text, Func<char, bool> predicate)
        {
            for (int index = 0; index < text.Length; index++)
            {
                if (!predicate(text[index]))
                {
                    if (index != 0)
                    {
                        return text.Substring(0, index);
                    }
                    return string.Empty;
                }
            }
            return text;
        }

        /// <summary>
        /// Parses into a fresh instance and checks only for trailing invalid letters;
        /// HasSpellingError is not consulted.
        /// </summary>
        public static bool IsValid(SyllableRules rules, string text)
        {
            Syllable syllable = new Syllable(rules);
            syllable.Parse(text);
            return syllable.InvalidLength == 0;
        }

        /// <summary>
        /// Builds a multi-line text of the parse state. The AccentedLetter line appears only while
        /// a tone is held.
        /// </summary>
        public string Dump()
        {
            StringBuilder builder = new StringBuilder();
            builder.AppendLine("Letters = " + this.Letters);
            builder.AppendLine("Raw = " + this.raw);
            builder.AppendLine("region = " + this.region);
            builder.AppendLine("InitialSyllableLength = " + this.InitialLength);
            builder.AppendLine("MiddleSyllableLength = " + this.MiddleLength);
            builder.AppendLine("FinalSyllableLength = " + this.FinalLength);
            builder.AppendLine("CD0TV = " + this.InvalidLength);
            builder.AppendLine("SignPosition = " + this.signPosition);
            builder.AppendLine("VTDauThanh = " + this.TonePosition);
            builder.AppendLine("Tone = " + this.Tone);
            if (this.AccentedLetter != '\0')
            {
                builder.AppendLine("AccentedLetter = " + this.AccentedLetter);
            }
            return builder.ToString();
        }

        /// <summary>
        /// Records the key in raw at once but leaves Letters and LowerLetters unchanged.
        /// CommitPending then adds the key as a letter, or DropPending takes it back out of raw.
        /// </summary>
        public void SetPending(char rawChar, char lowerChar)
        {
            this.raw.Append(rawChar);
            this.pendingRaw = rawChar;
            this.pendingLower = lowerChar;
        }

        /// <summary>
        /// Takes the pending key back out of the raw keys when it is typed as a word end instead.
        /// </summary>
        public void DropPending()
        {
            // Expects raw to end with the key added by SetPending; with raw empty, setting a
            // negative Length throws.
            this.raw.Length -= 1;
        }

        /// <summary>
        /// Adds a key to all three buffers as one more invalid letter, without any parsing.
        /// </summary>
        public void AppendInvalid(char rawChar, char lowerChar)
        {
            this.raw.Append(rawChar);
            this.Letters.Append(rawChar);
            this.LowerLetters.Append(lowerChar);
            this.invalidLength = this.InvalidLength + 1;
        }

        /// <summary>
        /// Grows the parse by the pending letter alone instead of running Append again. It applies
        /// the same rule checks one letter at a time and rewrites letters where "ưo" or "uơ" must
        /// become "ươ". It returns true only when the tone was moved onto the vowel just added. A
        /// rejected letter sets invalidLength to 1, counting only that letter.
        /// </summary>
        public bool CommitPending()
        {
            bool moved = false;
            this.Letters.Append(this.pendingRaw);
            this.LowerLetters.Append(this.pendingLower);
            bool invalid = false;
            string middle;
            int hornFix;
            int oldTonePosition;
            int newTonePosition;
            bool finalAllowed;
            int finalHornFix;
            string middleForFinal;
            int oldPosition;
            int newPosition;
            string currentMiddle;
            if (VietnameseChars.IsPlainVowel(this.pendingLower))
            {
                switch (this.region)
                {
                    case Choice.Initial:
                        // "q" followed by "u" becomes the initial "qu"; the middle stays empty and
                        // the region stays Initial.
                        if (this.InitialLength == 1 && this.LowerLetters[0] == 'q' && this.pendingLower == 'u')
                        {
                            this.initialLength = 2;
                            this.middleLength = 0;
                            break;
                        }
                        if (this.InitialLength > 0)
                        {
                            if (this.rules.CanCombineInitialVowel(this.LowerLetters.ToString(0, this.InitialLength), this.pendingLower.ToString()))
                            {
                                this.middleLength = 1;
                                this.region = Choice.Middle;
                                break;
                            }
                            invalid = true;
                            break;
                        }
                        else
                        {
                            // With no initial, the first vowel starts the middle without any rule
                            // check.
                            this.middleLength = 1;
                            this.region = Choice.Middle;
                            break;
                        }
                    case Choice.Middle:
                        // A fourth vowel is never accepted into the middle.
                        if (this.MiddleLength == 3)
                        {
                            invalid = true;
                            break;
                        }
                        if (this.signPosition >= 0)
                        {
                            middle = this.GetMiddle();
                            hornFix = 0;
                            // "ư" followed by "o" is accepted without a check, giving "ưo" for the
                            // horn fix below.
                            if (this.MiddleLength == 1 && middle[0] == 'ư' && this.pendingLower == 'o')
                            {
                                this.middleLength = this.MiddleLength + 1;
                                break;
                            }
                            // "ưo" and "uơ" are tested as "ươ". For example, "ưo" followed by "i"
                            // is checked as "ươi". hornFix records which letter must be rewritten
                            // if the check passes.
                            if (middle == "ưo")
                            {
                                hornFix = 1;
                            }
                            if (middle == "uơ")
                            {
                                hornFix = 2;
                            }
                            if (hornFix > 0)
                            {
                                middle = "ươ";
                            }
                            middle = middle + this.pendingLower;
                            if (this.rules.IsVowel(middle))
                            {
                                this.middleLength = this.MiddleLength + 1;
                                if (hornFix == 1)
                                {
                                    // Turns the second vowel into 'ơ' and moves the sign there; a
                                    // held tone moves with it, because the tone sits on the sign.
                                    this.SetLetter(this.InitialLength + 1, 'ơ');
                                    this.signPosition = this.InitialLength + 1;
                                    if (this.Tone != Tone.None)
                                    {
                                        this.MoveTone(this.signPosition);
                                        this.MarkModified(this.InitialLength);
                                        break;
                                    }
                                    else
                                    {
                                        this.MarkModified(this.InitialLength + 1);
                                        break;
                                    }
                                }
                                else
                                {
                                    if (hornFix != 2)
                                    {
                                        break;
                                    }
                                    // For "uơ", the first vowel becomes 'ư' and the sign stays on
                                    // the 'ơ'.
                                    this.SetLetter(this.InitialLength, 'ư');
                                    this.MarkModified(this.InitialLength);
                                    break;
                                }
                            }
                            else
                            {
                                invalid = true;
                                break;
                            }
                        }
                        else
                        {
                            // When "g" and "i" are followed by a vowel, the 'i' joins the initial
                            // "gi" and the new vowel becomes the one-letter middle. A tone that
                            // sat on the 'i' moves to index 2, the new vowel.
                            if (this.InitialLength == 1 && this.MiddleLength == 1 && this.LowerLetters[0] == 'g' && this.GetMiddle()[0] == 'i')
                            {
                                this.initialLength = 2;
                                this.middleLength = 1;
                                if (this.Tone == Tone.None)
                                {
                                    break;
                                }
                                this.MoveTone(2);
                                this.MarkModified(1);
                                moved = true;
                                break;
                            }
                            else
                            {
                                // The middle is grown first so the check can read it from the
                                // buffer; it is shrunk back when the check fails.
                                this.middleLength = this.MiddleLength + 1;
                                if (this.rules.IsStrippedVowel(this.GetMiddle()))
                                {
                                    if (this.Tone == Tone.None)
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        // Adding a vowel can shift where the tone belongs, so the
                                        // tone is moved to the position GetTonePosition now gives.
                                        oldTonePosition = this.TonePosition;
                                        newTonePosition = this.GetTonePosition();
                                        if (newTonePosition == oldTonePosition)
                                        {
                                            break;
                                        }
                                        else
                                        {
                                            this.MoveTone(newTonePosition);
                                            this.MarkModified(oldTonePosition);
                                            moved = newTonePosition == this.InitialLength + this.MiddleLength - 1;
                                            break;
                                        }
                                    }
                                }
                                else
                                {
                                    this.middleLength = this.MiddleLength - 1;
                                    invalid = true;
                                    break;
                                }
                            }
                        }
                    // A vowel after a final consonant is never accepted.
                    case Choice.Final:
                        invalid = true;
                        break;
                    default:
                        break;
                }
            }
            else
            {
                switch (this.region)
                {
                    case Choice.Initial:
                        // A lone 'q' is kept with no rule check, because the initial "qu" is only
                        // completed by the next letter.
                        if (this.InitialLength == 0 && this.pendingLower == 'q')
                        {
                            this.initialLength = 1;
                        }
                        else
                        {
                            // The range includes the pending letter, which was appended above, so
                            // the longer initial is checked as a whole.
                            if (!this.rules.IsInitial(this.LowerLetters.ToString(0, this.InitialLength + 1)))
                            {
                                invalid = true;
                            }
                            else
                            {
                                this.initialLength = this.InitialLength + 1;
                            }
                        }
                        break;
                    case Choice.Middle:
                        finalHornFix = 0;
                        // A consonant after the vowel must first be accepted as a final on its
                        // own.
                        if (!this.rules.IsFinal(this.pendingLower.ToString()))
                        {
                            finalAllowed = false;
                        }
                        else
                        {
                            // After a single vowel, any accepted final letter is allowed.
                            if (this.MiddleLength == 1)
                            {
                                finalAllowed = true;
                            }
                            else
                            {
                                middleForFinal = this.GetMiddle();
                                if (middleForFinal == "ưo")
                                {
                                    finalHornFix = 1;
                                }
                                else
                                {
                                    // "uơ" is only rewritten to "ươ" before a final when the rules
                                    // do not let "uơ" take a final.
                                    if (middleForFinal == "uơ" && !this.rules.AllowUoCombineWithFinalSyllable)
                                    {
                                        finalHornFix = 2;
                                    }
                                }
                                if (finalHornFix > 0)
                                {
                                    middleForFinal = "ươ";
                                }
                                if (this.signPosition >= 0)
                                {
                                    // finalLength is set to 1 for a moment so that IsValidMiddle
                                    // includes the new final letter in the syllable it checks.
                                    this.finalLength = 1;
                                    finalAllowed = this.IsValidMiddle(middleForFinal, false);
                                    this.finalLength = 0;
                                }
                                else
                                {
                                    finalAllowed = this.rules.CanCombineStrippedVowelFinal(middleForFinal, this.pendingLower.ToString()) || this.rules.CanStartFinal(middleForFinal, this.pendingLower.ToString());
                                }
                            }
                        }
                        if (finalAllowed)
                        {
                            this.region = Choice.Final;
                            if (finalHornFix > 0)
                            {
                                // The same horn rewrite as in the vowel case, done now that a
                                // final follows.
                                if (finalHornFix == 1)
                                {
                                    this.SetLetter(this.InitialLength + 1, 'ơ');
                                    this.signPosition = this.InitialLength + 1;
                                    if (this.Tone != Tone.None)
                                    {
                                        this.MoveTone(this.signPosition);
                                    }
                                }
                                else if (finalHornFix == 2)
                                {
                                    this.SetLetter(this.InitialLength, 'ư');
                                }
                                this.MarkModified(this.InitialLength);
                            }
                            else if (this.Tone != Tone.None)
                            {
                                // GetTonePosition depends on FinalLength, so the final is counted
                                // before the tone is placed. For example, "hoa" has its tone on
                                // 'o' at index 1; adding "n" gives a final, so the tone moves to
                                // 'a' at index 2.
                                this.finalLength = 1;
                                oldPosition = this.TonePosition;
                                newPosition = this.GetTonePosition();
                                if (newPosition != oldPosition)
                                {
                                    this.MoveTone(newPosition);
                                    this.finalLength = 0;
                                    this.MarkModified(oldPosition);
                                }
                            }
                            this.finalLength = 1;
                            break;
                        }
                        else
                        {
                            invalid = true;
                            break;
                        }
                    case Choice.Final:
                        currentMiddle = this.GetMiddle();
                        if (this.signPosition >= 0)
                        {
                            // The checked final includes the pending letter. The check with the
                            // initial is used when a sign is present; otherwise the stripped
                            // middle is checked with the final.
                            invalid = !this.rules.CanStartFinal(this.GetInitial(), currentMiddle, this.LowerLetters.ToString(this.InitialLength + this.MiddleLength, this.FinalLength + 1));
                        }
                        else
                        {
                            invalid = !this.rules.CanCombineStrippedVowelFinal(currentMiddle, this.LowerLetters.ToString(this.InitialLength + this.MiddleLength, this.FinalLength + 1));
                        }
                        if (!invalid)
                        {
                            this.finalLength = this.FinalLength + 1;
                        }
                        break;
                }
            }
            if (invalid)
            {
                this.invalidLength = 1;
            }
            return moved;
        }

        /// <summary>
        /// If the sign letter also holds the tone, the modifier is removed and the tone is kept.
        /// AccentedLetter is then updated to the new untoned letter. The method always returns
        /// false and sets CanGoiXuLyKyTu, which marks the key as one that removed a mark.
        /// </summary>
        private bool RemoveSign()
        {
            if (this.signPosition == this.TonePosition)
            {
                this.SetLetter(this.signPosition, VietnameseChars.RemoveModifierKeepTone(this.LowerLetters[this.signPosition]));
                this.accentedLetter = VietnameseChars.RemoveTone(this.LowerLetters[this.signPosition]);
            }
            else
            {
                this.SetLetter(this.signPosition, VietnameseChars.RemoveModifier(this.LowerLetters[this.signPosition]));
            }
            this.MarkModified(this.signPosition);
            this.signPosition = -1;
            this.CanGoiXuLyKyTu = true;
            return false;
        }

        public void ReplaceInitial(string initial)
        {
            // The sign and tone positions index the whole buffer, so they shift by the change in
            // initial length.
            int delta = initial.Length - this.InitialLength;
            if (delta != 0)
            {
                if (this.signPosition >= 0)
                {
                    this.signPosition += delta;
                }
                if (this.TonePosition >= 0)
                {
                    this.tonePosition = this.TonePosition + delta;
                }
            }
            string oldInitial = this.Letters.ToString(0, this.InitialLength);
            this.LowerLetters.Remove(0, this.InitialLength);
            this.Letters.Remove(0, this.InitialLength);
            this.LowerLetters.Insert(0, initial);
            // The case test runs on the letters left after the old initial was removed. An
            // all-upper syllable gets an upper-case initial; otherwise the case follows the old
            // initial.
            if (this.Letters.ToString().IsAllUpper())
            {
                initial = initial.ToUpper();
            }
            else
            {
                initial = VietnameseChars.MatchCase(oldInitial, initial);
            }
            this.Letters.Insert(0, initial);
            this.initialLength = initial.Length;
            // Letters from the first one that differs from the old initial count as modified.
            this.MarkModified(oldInitial.CommonPrefixLength(initial));
        }

        public void ReplaceFinal(string finalPart)
        {
            // The final comes after the sign and the tone, so their positions do not change here.
            int start = this.InitialLength + this.MiddleLength;
            string oldFinal = this.Letters.ToString(start, this.Letters.Length - start);
            this.Letters.Remove(this.Letters.Length - this.FinalLength, this.FinalLength);
            this.LowerLetters.Remove(this.LowerLetters.Length - this.FinalLength, this.FinalLength);
            this.LowerLetters.Append(finalPart);
            if (this.Letters.ToString().IsAllUpper())
            {
                finalPart = finalPart.ToUpper();
            }
            else
            {
                finalPart = VietnameseChars.MatchCase(oldFinal, finalPart);
            }
            this.Letters.Append(finalPart);
            this.finalLength = finalPart.Length;
            this.MarkModified(this.InitialLength + this.MiddleLength + oldFinal.CommonPrefixLength(finalPart));
        }

        public void ChangeTone(Tone newTone)
        {
            // Only changes a tone that exists to a different one; it does nothing without a tone
            // or when the tone is the same. AccentedLetter supplies the untoned base.
            if (!(this.Tone == Tone.None) & !(this.Tone == newTone))
            {
                this.tone = newTone;
                this.SetLetter(this.TonePosition, VietnameseChars.ApplyTone(this.AccentedLetter, this.Tone));
                this.MarkModified(this.TonePosition);
            }
        }

        private void SetMiddle(string newMiddle)
        {
            this.SetMiddleWithSign(this.GetMiddle(), newMiddle);
        }

        private void SetMiddleWithSign(string oldMiddle, string newMiddle)
        {
            // The sign is moved to the last modified letter of the new middle.
            this.signPosition = this.InitialLength + VietnameseChars.LastModifiedIndex(newMiddle);
            this.ReplaceMiddle(oldMiddle, newMiddle);
        }

        private void SetMiddleWithoutSign(string oldMiddle, string newMiddle)
        {
            this.signPosition = -1;
            this.ReplaceMiddle(oldMiddle, newMiddle);
        }

        /// <summary>
        /// newMiddle must be at least as long as oldMiddle, because both are read with the same
        /// index. Changed letters are written from the end. A held tone is then placed again by
        /// GetTonePosition, and the old letter is restored when the tone moves.
        /// </summary>
        private void ReplaceMiddle(string oldMiddle, string newMiddle)
        {
            for (int index = oldMiddle.Length - 1; index >= 0; index--)
            {
                if (oldMiddle[index] != newMiddle[index])
                {
                    this.SetLetter(this.InitialLength + index, newMiddle[index]);
                    this.MarkModified(this.InitialLength + index);
                }
            }
            if (this.Tone != Tone.None)
            {
                int oldPosition = this.TonePosition;
                this.tonePosition = this.GetTonePosition();
                if (oldPosition != this.TonePosition)
                {
                    this.SetLetter(oldPosition, this.AccentedLetter);
                }
                this.accentedLetter = this.LowerLetters[this.TonePosition];
                this.SetLetter(this.TonePosition, VietnameseChars.ApplyTone(this.LowerLetters[this.TonePosition], this.Tone));
                this.MarkModified(Math.Min(oldPosition, this.TonePosition));
            }
        }

        /// <summary>
        /// Used for a letter with a single modifier, such as 'e' and 'ê'. If the marked letter is
        /// already present, the modifier is removed. Otherwise the first plain match gets the
        /// modifier. For example, with "tiep" the scan finds 'e' at index 2, and "iê" is set if the
        /// rules accept it as a prefix. The method returns true only when a mark was added.
        /// </summary>
        private bool ToggleMark(char plain, char marked)
        {
            if (this.MiddleLength == 0)
            {
                this.CanGoiXuLyKyTu = true;
            }
            else
            {
                if (this.signPosition >= 0)
                {
                    if (this.AccentedLetter == marked)
                    {
                        return this.RemoveSign();
                    }
                    if (this.LowerLetters[this.signPosition] == marked)
                    {
                        return this.RemoveSign();
                    }
                    this.CanGoiXuLyKyTu = true;
                }
                else
                {
                    // A toned plain vowel shows as its toned form in LowerLetters, so the scan
                    // below cannot find it; AccentedLetter is checked first.
                    if (this.AccentedLetter == plain)
                    {
                        return this.TrySetMark(this.TonePosition, marked);
                    }
                    for (int index = this.InitialLength; index < this.InitialLength + this.MiddleLength; index++)
                    {
                        if (this.LowerLetters[index] == plain)
                        {
                            return this.TrySetMark(index, marked);
                        }
                    }
                    this.CanGoiXuLyKyTu = true;
                }
            }
            return false;
        }

        /// <summary>
        /// For a base letter with two modifiers, where alternative is the other one, such as 'ă'
        /// against 'â'. A letter that already holds the alternative modifier is switched to marked
        /// instead of being removed.
        /// </summary>
        private bool ToggleMark(char plain, char marked, char alternative)
        {
            if (this.MiddleLength == 0)
            {
                this.CanGoiXuLyKyTu = true;
            }
            else
            {
                if (this.signPosition >= 0)
                {
                    if (this.TonePosition >= 0)
                    {
                        // With a tone held, the sign letter shows in toned form, so the untoned
                        // AccentedLetter is compared instead.
                        if (this.AccentedLetter == marked)
                        {
                            return this.RemoveSign();
                        }
                        if (this.AccentedLetter == alternative)
                        {
                            return this.TrySetMark(this.signPosition, marked);
                        }
                        this.CanGoiXuLyKyTu = true;
                    }
                    else
                    {
                        if (this.LowerLetters[this.signPosition] == marked)
                        {
                            return this.RemoveSign();
                        }
                        if (this.LowerLetters[this.signPosition] == alternative)
                        {
                            return this.TrySetMark(this.signPosition, marked);
                        }
                        this.CanGoiXuLyKyTu = true;
                    }
                }
                else
                {
                    if (this.AccentedLetter == plain)
                    {
                        return this.TrySetMark(this.TonePosition, marked);
                    }
                    for (int index = this.InitialLength; index < this.InitialLength + this.MiddleLength; index++)
                    {
                        if (this.LowerLetters[index] == plain)
                        {
                            return this.TrySetMark(index, marked);
                        }
                    }
                    this.CanGoiXuLyKyTu = true;
                }
            }
            return false;
        }

        /// <summary>
        /// Looks up the whole untoned middle, for example "uoi" becoming "uôi" for the circumflex
        /// on o. The new middle is kept if the rules accept it as the start of a syllable. For
        /// "uơ", "ươ" is tried next. If nothing is added, the remove map can strip the mark. The
        /// method returns true only when a mark was added.
        /// </summary>
        private bool ToggleMark(IDictionary<string, string> addMap, IDictionary<string, string> removeMap)
        {
            if (this.MiddleLength > 0)
            {
                string middle = this.GetMiddle();
                string replacement;
                if (addMap.TryGetValue(middle, out replacement))
                {
                    if (this.IsValidMiddle(replacement, false))
                    {
                        this.SetMiddleWithSign(middle, replacement);
                        return true;
                    }
                    if (replacement == "uơ" && this.IsValidMiddle("ươ", false))
                    {
                        this.SetMiddleWithSign(middle, "ươ");
                        return true;
                    }
                }
                if (removeMap.TryGetValue(middle, out replacement))
                {
                    this.SetMiddleWithoutSign(middle, replacement);
                    this.CanGoiXuLyKyTu = true;
                }
            }
            this.CanGoiXuLyKyTu = true;
            return false;
        }

        public bool ApplyW()
        {
            // Unless the key three positions back in raw is 'u' while the region is Middle, the W
            // key first tries to add the letter "ư". Only when that fails does it toggle a horn or
            // breve on the middle.
            if (this.region != Choice.Middle || this.raw.Length < 3 || char.ToLower(this.raw[this.raw.Length - 3]) != 'u')
            {
                if (this.TryAppend("ư"))
                {
                    return true;
                }
            }
            // TryAppend may have set the flag; it is cleared so the toggle below decides it alone.
            this.CanGoiXuLyKyTu = false;
            return this.ToggleMark(Syllable.hornOrBreveMap, Syllable.hornOrBreveRemoveMap);
        }

        public bool TryAppend(string letters)
        {
            string lower = letters.ToLower();
            // An upper-case pending key turns all-lower letters to upper case.
            if (char.IsUpper(this.pendingRaw) && letters.IsAllLower())
            {
                letters = letters.ToUpper();
            }
            string rawText;
            // Typing the same letters again removes them. For example, "tư" followed by "ư" parses
            // "t" again and keeps raw, then sets CanGoiXuLyKyTu and returns true.
            if (this.GetLowerText().EndsWith(lower))
            {
                letters = this.Letters.ToString(0, this.Letters.Length - letters.Length);
                rawText = this.raw.ToString();
                this.Clear();
                this.Append(letters, false);
                this.raw.Append(rawText);
                this.MarkModified(this.LowerLetters.Length);
                this.CanGoiXuLyKyTu = true;
                return true;
            }
            // The letters are tried on a copy first, so this syllable only changes when all of
            // them are valid.
            Syllable copy = this.Clone();
            copy.Append(letters, false);
            if (copy.InvalidLength == 0)
            {
                this.MarkModified(this.LowerLetters.Length);
                this.Append(letters, false);
                return true;
            }
            this.CanGoiXuLyKyTu = true;
            return false;
        }

        public bool Backspace()
        {
            // raw loses its last key only when that key matches, case included, the letter being
            // removed. The method expects at least one letter, and returns true only when the
            // syllable became empty.
            if (this.raw.Length > 0 && this.raw[this.raw.Length - 1] == this.Letters[this.Letters.Length - 1])
            {
                this.raw.Length -= 1;
            }
            this.Letters.Length -= 1;
            this.LowerLetters.Length -= 1;
            if (this.Letters.Length == 0)
            {
                this.Clear();
                return true;
            }
            // Invalid letters are at the end, so they are removed first. When the last one goes,
            // the tone is placed again for the now valid syllable.
            if (this.InvalidLength > 0)
            {
                this.invalidLength = this.InvalidLength - 1;
                if (this.InvalidLength == 0 && this.Tone != Tone.None)
                {
                    int position = this.GetTonePosition();
                    if (position != this.TonePosition)
                    {
                        this.MarkModified(Math.Min(this.TonePosition, position));
                        this.MoveTone(position);
                    }
                }
                return false;
            }
            // After the cut, Letters.Length is the index of the removed letter.
            int removedPosition = this.Letters.Length;
            if (this.FinalLength > 0)
            {
                this.finalLength = this.FinalLength - 1;
                if (this.FinalLength == 0)
                {
                    this.region = Choice.Middle;
                    // A tone fixed by a sign stays where it is; otherwise losing the final can
                    // move it, as "hoan" back to "hoa" moves it from 'a' to 'o'.
                    if (this.TonePosition >= 0 && this.signPosition < 0)
                    {
                        int position = this.GetTonePosition();
                        if (position != this.TonePosition)
                        {
                            this.MarkModified(Math.Min(this.TonePosition, position));
                            this.MoveTone(position);
                        }
                    }
                }
            }
            else
            {
                if (this.MiddleLength > 0)
                {
                    this.middleLength = this.MiddleLength - 1;
                    // Removing the toned vowel removes the tone completely.
                    if (this.Tone != Tone.None && removedPosition == this.TonePosition)
                    {
                        this.accentedLetter = '\0';
                        this.tonePosition = -1;
                        this.tone = Tone.None;
                    }
                    if (removedPosition == this.signPosition)
                    {
                        // When the removed letter held the sign and the letter now last is 'ư',
                        // the sign moves to it. For example, removing the 'ơ' of "ươ" leaves the
                        // sign on the 'ư'.
                        if (this.LowerLetters[this.LowerLetters.Length - 1] == 'ư')
                        {
                            this.signPosition = this.InitialLength + this.MiddleLength - 1;
                        }
                        else
                        {
                            this.signPosition = -1;
                        }
                    }
                    if (this.MiddleLength == 0)
                    {
                        this.region = Choice.Initial;
                        // Removing the vowel of "gia" leaves "gi" as the initial, which is then
                        // split again into initial "g" and middle "i".
                        if (this.InitialLength == 2 && this.LowerLetters.ToString() == "gi")
                        {
                            this.initialLength = 1;
                            this.middleLength = 1;
                            this.region = Choice.Middle;
                        }
                    }
                    else
                    {
                        // A three-vowel middle cut to two can need the tone on a different vowel.
                        if (!(this.Tone == Tone.None) & !(removedPosition == this.TonePosition) && this.MiddleLength == 2)
                        {
                            int position = this.GetTonePosition();
                            if (position != this.TonePosition)
                            {
                                this.MarkModified(Math.Min(this.TonePosition, position));
                                this.MoveTone(position);
                            }
                        }
                    }
                }
                else
                {
                    // With no final or middle left, the removed letter belonged to the initial.
                    this.initialLength = this.InitialLength - 1;
                }
            }
            return false;
        }

        public bool IsValidSyllable()
        {
            return this.MiddleLength > 0 && this.InvalidLength == 0 && !this.HasSpellingError();
        }

        /// <summary>
        /// Only syllables with a vowel and some mark (sign, tone or a leading 'đ') can be reported
        /// here.
        /// </summary>
        public bool IsMarkedAndInvalid()
        {
            if (this.MiddleLength != 0 && this.HasMarks)
            {
                if (this.InvalidLength > 0 || this.HasSpellingError())
                {
                    return true;
                }
            }
            return false;
        }

        public bool HasSpellingError()
        {
            // In the Initial region there is no vowel yet, so nothing counts as a spelling error.
            switch (this.region)
            {
                case Choice.Middle:
                    // A single vowel only fails if it needs a final; a longer middle must also
                    // form a whole syllable under the strict check.
                    if (this.MiddleLength == 1)
                    {
                        return VietnameseChars.RequiresFinal(this.GetMiddle());
                    }
                    string middle = this.GetMiddle();
                    return VietnameseChars.RequiresFinal(middle) || !this.IsValidMiddle(middle, true);
                case Choice.Final:
                    {
                        bool invalid = false;
                        string finalPart = this.LowerLetters.ToString(this.InitialLength + this.MiddleLength, this.FinalLength);
                        // A stop final rejects tones that come strictly between Sac and Nang in
                        // the Tone enum.
                        if (this.Tone > Tone.None && this.Tone > Tone.Sac & this.Tone < Tone.Nang)
                        {
                            invalid = VietnameseChars.IsStopFinal(finalPart);
                        }
                        if (!invalid & this.MiddleLength > 0)
                        {
                            invalid = !this.rules.CanCombineVowelFinal(this.GetInitial(), this.GetMiddle(), finalPart);
                        }
                        return invalid;
                    }
                default:
                    return false;
            }
        }

        public void Restore()
        {
            // Parses the raw keys again, which drops every transformation; Parse puts the same
            // keys back into raw.
            int position = this.Letters.ToString().CommonPrefixLength(this.raw.ToString());
            this.Parse(this.raw.ToString());
            this.MarkModified(position);
        }

        public bool IsTransformed()
        {
            return this.Letters.Length != this.raw.Length || this.Letters.ToString() != this.raw.ToString();
        }

        /// <summary>
        /// A sign fixes the tone on its letter. Without a sign, a single vowel takes the tone, and
        /// the listed middles take it on the second vowel when the option is on. Other middles take
        /// it on the first of two vowels or the second of three when there is no final, and on the
        /// second vowel after a final. For example, "hoa" gives 'o' at index 1 and "hoan" gives 'a'
        /// at index 2.
        /// </summary>
        private int GetTonePosition()
        {
            if (this.signPosition < 0)
            {
                if (this.MiddleLength == 1)
                {
                    return this.InitialLength;
                }
                if (this.UseAlternativeTonePlacing && alternativeToneMiddles.Has(this.GetMiddle()))
                {
                    return this.InitialLength + 1;
                }
                if (this.FinalLength == 0)
                {
                    return this.InitialLength + ((this.MiddleLength == 3) ? 1 : 0);
                }
                return this.InitialLength + 1;
            }
            else
            {
                return this.signPosition;
            }
        }

        /// <summary>
        /// Moves an existing tone to where GetTonePosition now puts it; the old letter gets its
        /// untoned form back.
        /// </summary>
        public void RelocateTone()
        {
            if (this.Tone != Tone.None)
            {
                int position = this.GetTonePosition();
                if (this.TonePosition != position)
                {
                    this.SetLetter(this.TonePosition, this.AccentedLetter);
                    this.accentedLetter = this.LowerLetters[position];
                    this.SetLetter(position, VietnameseChars.ApplyTone(this.AccentedLetter, this.Tone));
                    this.MarkModified(Math.Min(position, this.TonePosition));
                    this.tonePosition = position;
                }
            }
        }

        public bool ToggleD()
        {
            // Only a one-letter initial is toggled. 'd' becomes 'đ' and returns true; 'đ' back to
            // 'd' returns false and sets the flag, as for any other key that removes a mark.
            if (this.InitialLength == 1)
            {
                switch (this.LowerLetters[0])
                {
                    case 'd':
                        this.SetLetter(0, 'đ');
                        this.MarkModified(0);
                        return true;
                    case 'đ':
                        this.SetLetter(0, 'd');
                        this.MarkModified(0);
                        this.CanGoiXuLyKyTu = true;
                        break;
                    default:
                        this.CanGoiXuLyKyTu = true;
                        break;
                }
            }
            else
            {
                this.CanGoiXuLyKyTu = true;
            }
            return false;
        }

        /// <summary>
        /// The alternative 'ă' is switched to 'â' instead of being cleared.
        /// </summary>
        public bool ToggleACircumflex()
        {
            return this.ToggleMark('a', 'â', 'ă');
        }

        public bool ToggleECircumflex()
        {
            return this.ToggleMark('e', 'ê');
        }

        public bool ToggleOCircumflex()
        {
            return this.ToggleMark(Syllable.oCircumflexMap, Syllable.oCircumflexRemoveMap);
        }

        public bool ToggleUHorn()
        {
            return this.ToggleMark('u', 'ư');
        }

        /// <summary>
        /// An 'ô' is switched to 'ơ', and ToggleABreve below switches 'â' to 'ă'.
        /// </summary>
        public bool ToggleOHorn()
        {
            return this.ToggleMark('o', 'ơ', 'ô');
        }

        public bool ToggleABreve()
        {
            return this.ToggleMark('a', 'ă', 'â');
        }

        public bool ToggleCircumflex()
        {
            return this.ToggleMark(Syllable.circumflexMap, Syllable.circumflexRemoveMap);
        }

        public bool ToggleHornOrBreve()
        {
            return this.ToggleMark(Syllable.hornOrBreveMap, Syllable.hornOrBreveRemoveMap);
        }

        public bool ToggleHorn()
        {
            return this.ToggleMark(Syllable.hornMap, Syllable.hornRemoveMap);
        }

        /// <summary>
        /// Sets the mark only if the middle with that letter still starts a valid syllable.
        /// </summary>
        private bool TrySetMark(int position, char letter)
        {
            if (this.IsValidWithLetter(position, letter))
            {
                this.SetMark(position, letter);
                return true;
            }
            this.CanGoiXuLyKyTu = true;
            return false;
        }

        private bool IsValidWithLetter(int position, char letter)
        {
            StringBuilder builder = new StringBuilder();
            // With a single vowel, the candidate middle is the letter alone; otherwise one letter
            // of the untoned middle is replaced. position must lie inside the middle.
            if (this.MiddleLength == 1)
            {
                builder.Append(letter);
            }
            else
            {
                builder.Append(this.GetMiddle());
                builder[position - this.InitialLength] = letter;
            }
            return this.IsValidMiddle(builder.ToString(), false);
        }

        private bool IsValidMiddle(string middle, bool strict)
        {
            string initial = null;
            string finalPart = null;
            // initial and finalPart are passed as null, not as empty text, when absent. strict
            // asks for a whole valid syllable; otherwise a valid beginning of one is enough.
            if (this.InitialLength > 0)
            {
                initial = this.LowerLetters.ToString(0, this.InitialLength);
            }
            if (this.FinalLength > 0)
            {
                finalPart = this.LowerLetters.ToString(this.InitialLength + this.MiddleLength, this.FinalLength);
            }
            if (strict)
            {
                return this.rules.IsValidSyllable(initial, middle, finalPart);
            }
            return this.rules.IsValidSyllablePrefix(initial, middle, finalPart);
        }

        private void SetMark(int position, char letter)
        {
            // The tone follows the sign, so the marked letter receives the tone and the old tone
            // letter is restored by MoveTone.
            if (this.Tone != Tone.None)
            {
                int oldPosition = this.TonePosition;
                this.SetLetter(position, letter);
                this.MoveTone(position);
                this.signPosition = position;
                this.MarkModified(Math.Min(oldPosition, position));
                return;
            }
            this.SetLetter(position, letter);
            this.signPosition = position;
            this.MarkModified(this.signPosition);
        }

        private void SetLetter(int position, char letter)
        {
            // The new letter is written in lower case when the shown letter was lower case, and in
            // upper case otherwise.
            this.Letters[position] = ((this.Letters[position] == this.LowerLetters[position]) ? letter : char.ToUpper(letter));
            this.LowerLetters[position] = letter;
        }

        public bool RemoveTone()
        {
            // Only removes a tone from a syllable with no invalid letters; it returns true when a
            // tone was removed.
            if (this.InvalidLength == 0 && this.Tone != Tone.None)
            {
                this.ClearTone();
                return true;
            }
            this.CanGoiXuLyKyTu = true;
            return false;
        }

        public bool ApplyTone(Tone newTone)
        {
            if (this.MiddleLength == 0)
            {
                this.CanGoiXuLyKyTu = true;
            }
            else
            {
                // Choosing the tone already held removes it. The call returns false with the flag
                // set, like the other mark removals.
                if (newTone == this.Tone)
                {
                    this.ClearTone();
                    this.CanGoiXuLyKyTu = true;
                }
                else
                {
                    string finalPart;
                    // A tone strictly between Sac and Nang is refused on a stop final, the same
                    // rule HasSpellingError applies.
                    if (this.FinalLength > 0 & newTone > Tone.Sac & newTone < Tone.Nang)
                    {
                        finalPart = this.LowerLetters.ToString(this.InitialLength + this.MiddleLength, this.FinalLength);
                        if (VietnameseChars.IsStopFinal(finalPart))
                        {
                            this.CanGoiXuLyKyTu = true;
                            return false;
                        }
                    }
                    // With a sign set, the middle must still start a valid syllable, except for
                    // the middle "ưo".
                    if (this.signPosition >= 0 && this.LowerLetters.ToString(this.InitialLength, this.MiddleLength) != "ưo" && !this.IsValidMiddle(this.GetMiddle(), false))
                    {
                        this.CanGoiXuLyKyTu = true;
                        return false;
                    }
                    this.tone = newTone;
                    int position = this.GetTonePosition();
                    // When a tone is already held, AccentedLetter keeps the untoned base; it is
                    // only read from the buffer for a first tone.
                    if (this.AccentedLetter == '\0')
                    {
                        this.accentedLetter = this.LowerLetters[position];
                    }
                    char letter = VietnameseChars.ApplyTone(this.AccentedLetter, this.Tone);
                    this.SetLetter(position, letter);
                    this.tonePosition = position;
                    this.MarkModified(this.TonePosition);
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Expects a tone at TonePosition; callers check Tone first.
        /// </summary>
        private void ClearTone()
        {
            this.SetLetter(this.TonePosition, this.AccentedLetter);
            this.MarkModified(this.TonePosition);
            this.tone = Tone.None;
            this.tonePosition = -1;
            this.accentedLetter = '\0';
        }

        private void PlaceTone()
        {
            this.MoveTone(this.GetTonePosition());
        }

        /// <summary>
        /// Expects a tone already placed. The letter at the target is read as the new untoned base,
        /// so the caller must not have left a toned letter there.
        /// </summary>
        private void MoveTone(int position)
        {
            if (this.TonePosition != position)
            {
                this.SetLetter(this.TonePosition, this.AccentedLetter);
            }
            this.accentedLetter = this.LowerLetters[position];
            this.SetLetter(position, VietnameseChars.ApplyTone(this.LowerLetters[position], this.Tone));
            this.tonePosition = position;
        }

        public string GetText()
        {
            return this.Letters.ToString();
        }

        public string GetLowerText()
        {
            return this.LowerLetters.ToString();
        }

        public string GetInitial()
        {
            return this.LowerLetters.ToString(0, this.InitialLength);
        }

        /// <summary>
        /// Returns the middle with the tone removed by putting AccentedLetter at the tone index, or
        /// empty when there is no middle. Parsing and the rule checks rely on it being untoned.
        /// </summary>
        public string GetMiddle()
        {
            StringBuilder builder = new StringBuilder();
            if (this.MiddleLength > 0)
            {
                if (this.TonePosition >= 0)
                {
                    if (this.MiddleLength == 1)
                    {
                        builder.Append(this.AccentedLetter);
                    }
                    else
                    {
                        builder.Append(this.LowerLetters.ToString(this.InitialLength, this.MiddleLength));
                        builder[this.TonePosition - this.InitialLength] = this.AccentedLetter;
                    }
                }
                else
                {
                    builder.Append(this.LowerLetters.ToString(this.InitialLength, this.MiddleLength));
                }
            }
            return builder.ToString();
        }

        public string GetFinal()
        {
            if (this.FinalLength == 0)
            {
                return string.Empty;
            }
            return this.LowerLetters.ToString(this.InitialLength + this.MiddleLength, this.FinalLength);
        }

        public string GetInitialAndMiddle()
        {
            return this.LowerLetters.ToString(0, this.InitialLength + this.MiddleLength);
        }

        /// <summary>
        /// Takes everything after the initial, including the final and any invalid letters.
        /// </summary>
        public string GetRhyme()
        {
            int start = this.InitialLength;
            return this.LowerLetters.ToString(start, this.LowerLetters.Length - start);
        }

        public void RemoveInvalid()
        {
            // Removes the trailing invalid letters from Letters and LowerLetters; raw keeps its
            // keys.
            this.Letters.Remove(this.Letters.Length - this.InvalidLength, this.InvalidLength);
            this.LowerLetters.Remove(this.LowerLetters.Length - this.InvalidLength, this.InvalidLength);
            this.invalidLength = 0;
        }

        public string GetValidText()
        {
            return this.Letters.ToString(0, this.Letters.Length - this.InvalidLength);
        }

        /// <summary>
        /// Drops one key from all three buffers and resets the invalid count to 0, however many
        /// letters were invalid. All three buffers must be non-empty.
        /// </summary>
        public void RemoveLast()
        {
            this.raw.Length -= 1;
            this.Letters.Length -= 1;
            this.LowerLetters.Length -= 1;
            this.invalidLength = 0;
        }

        private static Dictionary<string, string> CreateMap(string keys, string values)
        {
            string[] keyParts = keys.Split(' ');
            // values must have at least as many parts as keys, and a repeated key throws on Add.
            string[] valueParts = values.Split(' ');
            Dictionary<string, string> map = new Dictionary<string, string>(keyParts.Length);
            for (int index = 0; index < keyParts.Length; index++)
            {
                map.Add(keyParts[index], valueParts[index]);
            }
            return map;
        }

        public bool UseAlternativeTonePlacing
        {
            get
            {
                return this.useAlternativeTonePlacing;
            }
            set
            {
                // Only GetTonePosition reads this value; a tone already placed moves only through
                // a later placement such as RelocateTone.
                this.useAlternativeTonePlacing = value;
            }
        }

        public int InitialLength
        {
            get
            {
                return this.initialLength;
            }
        }

        public int FinalLength
        {
            get
            {
                return this.finalLength;
            }
        }

        public int MiddleLength
        {
            get
            {
                return this.middleLength;
            }
        }

        public int TonePosition
        {
            get
            {
                return this.tonePosition;
            }
        }

        public Tone Tone
        {
            get
            {
                return this.tone;
            }
        }

        public char AccentedLetter
        {
            get
            {
                return this.accentedLetter;
            }
        }

        public int InvalidLength
        {
            get
            {
                return this.invalidLength;
            }
        }

        public bool HasVowel
        {
            get
            {
                return this.MiddleLength > 0;
            }
        }

        public bool HasMarks
        {
            get
            {
                // HasSignOrTone is tested first. Without a sign or tone, the first letter is read,
                // so the syllable must not be empty.
                return this.HasSignOrTone() || this.LowerLetters[0] == 'đ';
            }
        }

        /// <summary>
        /// True when the syllable starts with a valid initial consonant or with its vowel.
        /// </summary>
        public bool IsChuCaiDauHopLe()
        {
            return this.InitialLength > 0 || this.MiddleLength > 0;
        }

        /// <summary>
        /// Marks the text from the first letter that differs from the raw keys as modified.
        /// </summary>
        public void CalculateModifiedPosition()
        {
            // ResetModification also clears CanGoiXuLyKyTu.
            this.ResetModification();
            if (this.IsTransformed())
            {
                this.MarkModified(this.Letters.ToString().CommonPrefixLength(this.raw.ToString()));
            }
        }

        public bool HasSignOrTone()
        {
            return this.signPosition >= 0 || !(this.Tone == Tone.None);
        }

        public bool IsInvalid
        {
            get
            {
                return this.InvalidLength > 0;
            }
        }

        public int ModifiedPosition
        {
            get
            {
                return this.modifiedPosition;
            }
            private set
            {
                this.modifiedPosition = value;
            }
        }

        public bool CanGoiXuLyKyTu
        {
            get
            {
                return this.canGoiXuLyKyTu;
            }
            private set
            {
                this.canGoiXuLyKyTu = value;
            }
        }

        private void MarkModified(int position)
        {
            // Keeps the lowest position given; -1 means nothing was marked yet, so the first mark
            // is always taken.
            if (this.ModifiedPosition < 0 | this.ModifiedPosition > position)
            {
                this.ModifiedPosition = position;
            }
        }

        public override string ToString()
        {
            return this.Letters.ToString();
        }

        public Syllable Clone()
        {
            // The copy shares the rules object. It does not get the pending key or CanGoiXuLyKyTu.
            Syllable copy = new Syllable(this.rules);
            copy.raw.Append(this.raw.ToString());
            copy.Letters.Append(this.Letters.ToString());
            copy.LowerLetters.Append(this.LowerLetters.ToString());
            copy.initialLength = this.InitialLength;
            copy.middleLength = this.MiddleLength;
            copy.finalLength = this.FinalLength;
            copy.region = this.region;
            copy.signPosition = this.signPosition;
            copy.tonePosition = this.TonePosition;
            copy.tone = this.Tone;
            copy.accentedLetter = this.AccentedLetter;
            copy.invalidLength = this.InvalidLength;
            copy.ModifiedPosition = this.ModifiedPosition;
            copy.UseAlternativeTonePlacing = this.UseAlternativeTonePlacing;
            return copy;
        }

        public void Clear()
        {
            this.raw.Length = 0;
            this.Letters.Length = 0;
            this.LowerLetters.Length = 0;
            this.Reset();
        }

        /// <summary>
        /// Resets only the parse state; the buffers, ModifiedPosition and UseAlternativeTonePlacing
        /// are left unchanged.
        /// </summary>
        private void Reset()
        {
            this.initialLength = 0;
            this.middleLength = 0;
            this.finalLength = 0;
            this.invalidLength = 0;
            this.region = Choice.Initial;
            this.signPosition = -1;
            this.tone = Tone.None;
            this.tonePosition = -1;
            this.accentedLetter = '\0';
        }

        public void ResetModification()
        {
            this.ModifiedPosition = -1;
            this.CanGoiXuLyKyTu = false;
        }
    }
}
