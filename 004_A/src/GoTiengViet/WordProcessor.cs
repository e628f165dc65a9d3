/*
 * Turns a stream of keystrokes into shaped Vietnamese syllables and records, after each key, which
 * text the display must rewrite. HandleChar(char, bool) enters ProcessChar, which starts a working
 * syllable, edits it through a KeyMap function or appends a plain letter. A separator key goes to
 * HandleChar(char), which tries advanced then plain shortcuts, then initial/final shortcuts,
 * spelling correction and key restore, and finally flushes the word and appends the key to the
 * trailing run. markedPositions keeps, for each word start, the run length that came before it, so
 * RemoveCurrentLetters, PopMarkedPosition and ReopenLastFlushedWord can walk back across word
 * boundaries. Every visible change goes through CreateUndo into MacroContext, and shortcuts and
 * corrections are pushed on undoMacroStack so ClearLastMacro can reverse them in turn.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using GoTiengViet.Core;
using A;
using MineLor;
using System.ComponentModel;

namespace GoTiengViet
{
    /// <summary>
    /// Turns keystrokes into syllables and keeps the typed text as three parts: letters (flushed
    /// words plus non-letter runs), flushedWords (finished syllables whose Letters text sits at the
    /// end of letters, in order) and workingWord (the syllable being typed, not yet in letters).
    /// Each change that the display must apply is written to MacroContext.FirstValue / SecondValue as
    /// "replace this tail with that".
    /// </summary>
    public sealed class WordProcessor
    {

        #region Fields

        private readonly StringBuilder letters = new StringBuilder();               // Các ký tự đã gõ
        private readonly List<Syllable> flushedWords = new List<Syllable>();    // Các từ đã hoàn thiện

        private Syllable workingWord;                                      // Từ đang gõ
        /// <summary>
        /// Snapshot of workingWord taken before each edit. Its Letters length tells how many old
        /// characters the display must replace, and GetLastString reads the old tail from it.
        /// </summary>
        private Syllable lastWorkingWord;

        /// <summary>
        /// Holds one entry per word start: the workingDigitsLength that was current just before
        /// that word began. PopMarkedPosition restores it when the word is removed. An entry of 1,
        /// with letters ending in a space, is how the compound checks know two words were split by
        /// exactly one space.
        /// </summary>
        private readonly List<int> markedPositions = new List<int>();               // Các vị trí đã đánh dấu phục hồi    

        /// <summary>
        /// Counts the characters at the end of letters that were appended outside any syllable
        /// (spaces, punctuation, raw keys). Zero means letters ends exactly with the last flushed
        /// word's text.
        /// </summary>
        private int workingDigitsLength;                                            // Chiều dài của các ký số đang gõ dở
        /// <summary>
        /// Set by every input entry point. Reset returns at once while it is false.
        /// </summary>
        private bool hasInput = false;
        /// <summary>
        /// Set when a Thoat key is pressed once; the next key is then appended as a
        /// plain letter instead of being taken as a command.
        /// </summary>
        private bool isEscapePending;

        // Autocorrect

        private readonly Stack<ReplaceRule> undoMacroStack = new Stack<ReplaceRule>();
        /// <summary>
        /// Holds the working word as it was just before HandleChar restored its keys, so
        /// ClearLastMacro can put it back. It is cleared by StartNewWord, any removal and any
        /// backspace, so an old restore cannot be undone after the text moves on.
        /// </summary>
        private Syllable lastRestoringWord;

        /// <summary>
        /// Index i of each source array pairs with index i of the array on the next line (f with
        /// ph, j with gi, w with qu). The same pairing by index holds for every array pair below,
        /// so each pair must keep equal length and matching order.
        /// </summary>
        private static readonly string[] initMacroInitialSyllables = { "f", "j", "w" };
        private static readonly string[] initMacroFinalSyllables = { "ph", "gi", "qu" };
        private static readonly string[] finalMacroInitialSyllables = { "g", "h", "k" };
        private static readonly string[] finalMacroFinalSyllables = { "ng", "nh", "ch" };
        /// <summary>
        /// These pairs map both ways, for example s at index 0 becomes x and x at index 1 becomes
        /// s. Array.IndexOf takes the first exact match, so ng (index 6) becomes ngh and ngh (index
        /// 7) becomes ng.
        /// </summary>
        private static readonly string[] confusedInitialSyllables = { "s", "x", "l", "r", "ch", "tr", "ng", "ngh", "g", "gh" };
        private static readonly string[] correctedInitialSyllables = { "x", "s", "r", "l", "tr", "ch", "ngh", "ng", "gh", "g" };
        /// <summary>
        /// Finals swap c with t and n with ng.
        /// </summary>
        private static readonly string[] confusedFinalSyllables = { "c", "t", "n", "ng" };
        private static readonly string[] correctedFinalSyllables = { "t", "c", "ng", "n" };
        /// <summary>
        /// Hoi becomes Nga and Nga becomes Hoi.
        /// </summary>
        private static readonly Tone[] restoreSourceTones = { Tone.Hoi, Tone.Nga };
        private static readonly Tone[] restoreTargetTones = { Tone.Nga, Tone.Hoi };

        #endregion

        #region Constructor

        public WordProcessor(DictionaryLoader loader, SyllableRules composer, ITextProvider clipboardProvider)
        {
            replaceMacroDictionary = new Dictionary<string, string>();
            dynamicMacroDictionary = new Dictionary<string, string>();

            // Assigned through the setter, so GetMacro and the two dictionaries start empty rather
            // than null. The dictionaries must already exist here because the setter clears and
            // fills them.
            Macros = new ReplaceRule[0];

            IgnoreMacroCase = true;
            IsMacroEnabled = true;

            macroContext = new SmartString();
            dictionaryLoader = loader;
            clipboardTextProvider = clipboardProvider;
            RestoreMisspelledWord = true;
            syllableComposer = composer;
            // The field starts false, so this goes through the setter's change branch and adds
            // every initial alias to the composer.
            UseLessCommonInitialSyllables = true;
        }

        #endregion

        #region Properties

        /// <summary>
        /// After each handled key, FirstValue holds the tail the display must remove and
        /// SecondValue the text that replaces it. HandleMacro can also set Count for the caret.
        /// </summary>
        public SmartString MacroContext { get { return macroContext; } }
            
        /// <summary>
        /// True once any input method has run since the last Reset.
        /// </summary>
        public bool IsKeyHandled { get { return hasInput; } }

        [SettingProperty]
        [SettingMember]
        public SyllableRules SyllableComposer
        {
            get { return syllableComposer; }
        }
        private readonly SmartString macroContext;
        private ITextProvider clipboardTextProvider;
        private bool useAlternativeTonePlacing;
        private bool allowContinuousWords;
        private bool checkSpellingUsingDictionary;
        private bool restoreMisspelledWord;
        private bool useLessCommonInitialSyllables;
        private bool ignoreMacroCase;
        private bool disableKeyOnMacro;
        private bool isInitialSyllableMacroEnabled;
        private bool isFinalSyllableMacroEnabled;
        private readonly Dictionary<string, string> dynamicMacroDictionary;
        private readonly Dictionary<string, string> replaceMacroDictionary;
        private ReplaceRule[] macros;
        private bool isAdvancedMacroEnabled;
        private bool correctMisspelledCompoundWord;
        private bool correctMisspelledSingleWord;
        private bool autoAddAcute;
        private bool isMacroEnabled;
        private Dictionary<char, KeyFunctionValue> keyMapping;
        private readonly DictionaryLoader dictionaryLoader;
        private readonly SyllableRules syllableComposer;

        [SettingMember]
        [Description("Đặt dấu thanh oà, uý ( thay vì òa, úy )")]
        public bool UseAlternativeTonePlacing
        {
            get { return useAlternativeTonePlacing; }
            // Pushes the new value into every flushed word and the working word, so each of them
            // is rendered with the same placement afterwards.
            set
            {
                if (useAlternativeTonePlacing != value)
                {
                    useAlternativeTonePlacing = value;
                    flushedWords.ForEach(f => f.UseAlternativeTonePlacing = value);
                    if (workingWord != null)
                        workingWord.UseAlternativeTonePlacing = value;
                }
            }
        }

        [SettingMember]
        [Description("Cho phép gõ các từ tiếng Việt liên tục mà không cần dấu cách / chấm")]
        public bool AllowContinuousWords
        {
            get { return allowContinuousWords; }
            set { allowContinuousWords = value; }
        }

        [SettingMember]
        [Description("Dùng từ điển để kiểm tra chính tả")]
        public bool CheckSpellingUsingDictionary
        {
            get { return checkSpellingUsingDictionary; }
            set { checkSpellingUsingDictionary = value; }
        }

        [SettingMember]
        [Description("Tự động khôi phục phím với từ sai chính tả")]
        public bool RestoreMisspelledWord
        {
            get { return restoreMisspelledWord; }
            set { restoreMisspelledWord = value; }
        }

        [SettingMember]
        [Description("Dùng các phụ âm đầu : dz f j w z")]
        public bool UseLessCommonInitialSyllables
        {
            get { return useLessCommonInitialSyllables; }
            // When turned off, an alias that is also an initial shortcut (f, j, w) is kept while
            // initial shortcuts are on. That way, turning one option off does not take away an
            // initial the other option still needs.
            set
            {
                if (useLessCommonInitialSyllables != value)
                {
                    useLessCommonInitialSyllables = value;
                    if (useLessCommonInitialSyllables)
                    {
                        foreach (var kvp in VietnameseChars.InitialAliases)
                            syllableComposer.AddInitial(kvp.Key, kvp.Value);
                    }
                    else
                    {
                        foreach (var kvp in VietnameseChars.InitialAliases)
                            if (!isInitialSyllableMacroEnabled ||
                                !initMacroInitialSyllables.Contains(kvp.Key))
                                syllableComposer.RemoveInitial(kvp.Key);
                    }
                }
            }
        }


        //MacroContext
        [SettingMember]
        [Description("Tự động đổi \"hoa/thường\" kết quả gõ tắt")]
        public bool IgnoreMacroCase
        {
            get { return ignoreMacroCase; }
            set { ignoreMacroCase = value; }
        }
        
        
        [SettingMember]
        [Description("Chặn phím Space Enter Tab Esc khi gõ tắt")]
        public bool ChanPhimKhiGoTat
        {
            get { return disableKeyOnMacro; }
            set { disableKeyOnMacro = value; }
        }

        //Initial syllable expansion
        [SettingMember]
        [Description("Gõ tắt phụ âm đầu : f -> ph , j -> gi , w -> qu")]
        public bool IsInitialSyllableMacroEnabled
        {
            get { return isInitialSyllableMacroEnabled; }
            // This mirrors the check in UseLessCommonInitialSyllables: on disable, f, j or w stays
            // if it is also an initial alias while less common initials are on.
            set
            {
                if (isInitialSyllableMacroEnabled != value)
                {
                    isInitialSyllableMacroEnabled = value;
                    if (isInitialSyllableMacroEnabled)
                    {
                        for (var i = 0; i < initMacroInitialSyllables.Length; i++)
                            syllableComposer.AddInitial(initMacroInitialSyllables[i], initMacroFinalSyllables[i]);
                    }
                    else
                    {
                        foreach (var inputSyllable in initMacroInitialSyllables)
                            if (!UseLessCommonInitialSyllables ||
                                !VietnameseChars.InitialAliases.
                                    ContainsKey(inputSyllable))
                                syllableComposer.RemoveInitial(inputSyllable);
                    }
                }
            }
        }

        //Final syllable expansion
        [SettingMember]
        [Description("Gõ tắt phụ âm cuối : g -> ng , h -> nh , k -> ch")]
        public bool IsFinalSyllableMacroEnabled
        {
            get { return isFinalSyllableMacroEnabled; }
            // Disabling removes g, h and k from the composer's finals without checking any other
            // option.
            set
            {
                if (isFinalSyllableMacroEnabled != value)
                {
                    isFinalSyllableMacroEnabled = value;
                    if (isFinalSyllableMacroEnabled)
                    {
                        for (var i = 0; i < finalMacroInitialSyllables.Length; i++)
                            syllableComposer.AddFinal(finalMacroInitialSyllables[i], finalMacroFinalSyllables[i]);
                    }
                    else
                    {
                        foreach (var inputSyllable in finalMacroInitialSyllables)
                            syllableComposer.RemoveFinal(inputSyllable);
                    }
                }
            }
        }

        [SettingMember]
        [Description("Gõ tắt 2")]
        public bool IsAdvancedMacroEnabled
        {
            get { return isAdvancedMacroEnabled; }
            set { isAdvancedMacroEnabled = value; }
        }

        [SettingMember]
        [Description("Sửa lỗi chính tả Các từ ghép")]
        public bool CorrectMisspelledCompoundWord
        {
            get { return correctMisspelledCompoundWord; }
            // Turning on only takes effect if LoadDictionary returns true; otherwise the field
            // stays false. The processor registers with the loader only after a successful load
            // and unregisters when the option is turned off.
            set
            {
                if (correctMisspelledCompoundWord != value)
                {
                    if (value)
                    {
                        correctMisspelledCompoundWord = dictionaryLoader.LoadDictionary();
                        if (correctMisspelledCompoundWord)
                            dictionaryLoader.AddUser(this);
                    }
                    else
                    {
                        correctMisspelledCompoundWord = false;
                        dictionaryLoader.RemoveUser(this);
                    }
                }
            }
        }

        [SettingMember]
        [Description("Sửa lỗi chính tả Các từ đơn")]
        public bool CorrectMisspelledSingleWord
        {
            get { return correctMisspelledSingleWord; }
            set
            {
                // Unlike the compound option, this does not load the dictionary; the single-word
                // check uses WordList.
                correctMisspelledSingleWord = value;
               
            }
        }

        /// <summary>
        /// HandleChar reads this: a valid working word with no tone and a final that passes
        /// IsStopFinal gets Tone.Sac before the compound and single-word checks.
        /// </summary>
        [SettingMember]
        [Description("Tự động thêm dấu Sắc vào những từ có phụ âm cuối là: c ch p t")]
        public bool TuThemDauSac
        {
            get { return autoAddAcute; }
            set { autoAddAcute = value; }
        }

        public bool IsMacroEnabled
        {
            get { return isMacroEnabled; }
            set { isMacroEnabled = value; }
        }

        /// <summary>
        /// ProcessChar looks up every key in this map, so it must be set before input arrives.
        /// </summary>
        public Dictionary<char, KeyFunctionValue> KeyMap
        {
            get { return keyMapping; }
            set { keyMapping = value; }
            
        }
        public ReplaceRule[] Macros
        {
            get { return macros; }
            set
            {
                macros = value;
                // Every shortcut can be named by a % code; one whose text holds % codes is also an
                // advanced shortcut, expanded by HandleMacro.
                replaceMacroDictionary.Clear();
                dynamicMacroDictionary.Clear();
                foreach (var macro in value)
                {
                    // A later rule with the same Replace text overwrites an earlier one in both
                    // dictionaries. GetMacro instead scans the array in order and returns the
                    // first match.
                    replaceMacroDictionary[macro.Replace] = macro.By;
                    if (macro.By.IndexOf('%') >= 0)
                        dynamicMacroDictionary[macro.Replace] = macro.By;
                }
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Returns letters followed by the working word. With no working word and withoutTrailingRun
        /// true, the trailing non-word run (workingDigitsLength characters) is cut off instead.
        /// </summary>
        public string ToString(bool withoutTrailingRun)
        {
            // Example: letters "xin " with workingDigitsLength 1 and no working word gives "xin"
            // when withoutTrailingRun is true and "xin " when it is false.
            var fullText = letters.ToString();
            if (workingWord == null)
            {
                if (withoutTrailingRun)
                    fullText = fullText.Remove(fullText.Length - workingDigitsLength);
            }
            else
                fullText += workingWord.ToString();

            return fullText;
        }

        /// <summary>
        /// Builds a debug dump: the working word first, then the flushed words from newest to
        /// oldest, which is the order in which removal reaches them.
        /// </summary>
        public string ToContentString()
        {
            var sb = new StringBuilder();
            sb.AppendLine("Letters=" + letters);
            sb.AppendLine("----------");
            if (workingWord != null)
            {
                sb.Append(workingWord.Dump());
                sb.AppendLine("----------");
            }

            for (var i = flushedWords.Count - 1; i >= 0; i--)
            {
                sb.Append(flushedWords[i].Dump());
                sb.AppendLine("----------");
            }

            return sb.ToString();
        }

        /// <summary>
        /// Clears all typing state, the undo stack and the pending restore together, so nothing
        /// from before the reset can be undone.
        /// </summary>
        public void Reset()
        {
            if (!hasInput) return;

            hasInput = false;
            flushedWords.Clear();
            workingWord = null;
            markedPositions.Clear();
            workingDigitsLength = 0;
            letters.Length = 0;
            lastRestoringWord = null;
            undoMacroStack.Clear();
        }

        /// <summary>
        /// Pushes the run length before this word onto markedPositions and zeroes the run, so
        /// PopMarkedPosition can restore it later. lastWorkingWord starts as a clone of the empty
        /// word, giving the first key's diff a base.
        /// </summary>
        private void StartNewWord()
        {
            markedPositions.Add(workingDigitsLength);
            workingDigitsLength = 0;
            lastRestoringWord = null;
            workingWord = new Syllable(SyllableComposer);
            workingWord.UseAlternativeTonePlacing = UseAlternativeTonePlacing;
            workingWord.ResetModification();
            lastWorkingWord = workingWord.Clone();
        }

        private void FlushCurrentWord()
        {
            // A null working word makes this a no-op, so callers flush without checking first.
            if (workingWord == null) return;

            // The word's Letters is what is added to letters; ReopenLastFlushedWord removes the same
            // Letters length, so the two must use the same text.
            letters.Append(workingWord.Letters.ToString());
            flushedWords.Add(workingWord);
            workingWord = null;
            lastWorkingWord = null;
        }

        /// <summary>
        /// Inverse of FlushCurrentWord: moves the last flushed word back to workingWord and cuts
        /// its Letters off letters. Does nothing when no word is flushed.
        /// </summary>
        private void ReopenLastFlushedWord()
        {
            if (flushedWords.Count > 0)
            {
                workingWord = flushedWords[flushedWords.Count - 1];
                flushedWords.RemoveAt(flushedWords.Count - 1);
                var length = workingWord.Letters.Length;
                letters.Remove(letters.Length - length, length);
            }
        }

        /// <summary>
        /// Reverses StartNewWord: the saved run length becomes current again. A saved length of 0
        /// means the word began right after a flushed word with nothing between them, so that word
        /// is reopened as the working word.
        /// </summary>
        private void PopMarkedPosition()
        {
            if (markedPositions.Count > 0)
            {
                workingDigitsLength = markedPositions[markedPositions.Count - 1];
                markedPositions.RemoveAt(markedPositions.Count - 1);
                if (workingDigitsLength == 0)
                    ReopenLastFlushedWord();
            }
        }

        /// <summary>
        /// Strips the common prefix so only the changed tail is replaced. Example: "than" and
        /// "thân" share "th" (index 2), giving FirstValue "an" and SecondValue "ân". An index of 0 keeps
        /// both strings whole.
        /// </summary>
        private void CreateUndo(string replace, string by)
        {
            var index = replace.CommonPrefixLength(by);
            if (index > 0)
            {
                replace = replace.Substring(index);
                by = by.Substring(index);
            }

            macroContext.FirstValue = replace;
            macroContext.SecondValue = by;
        }

        /// <summary>
        /// Takes the old tail from GetLastString, so lastWorkingWord must still hold the state from
        /// before the edit. The backspace paths pass null, which leaves SecondValue null.
        /// </summary>
        private void CreateUndo(int count, string by)
        {
            macroContext.FirstValue = GetLastString(count);
            macroContext.SecondValue = by;
        }

        /// <summary>
        /// This is the entry point for each typed key; it marks that input happened and hands off
        /// to ProcessChar.
        /// </summary>
        public bool HandleChar(char key, bool isControlKeyPressed)
        {
            hasInput = true;
            return ProcessChar(key, isControlKeyPressed);
        }

        /// <summary>
        /// Letters and digits are appended raw to the trailing run without building a syllable, and
        /// the method returns false. Any other key goes through HandleChar(char), which runs
        /// shortcut and correction logic on the text already in letters.
        /// </summary>
        public bool TryReadChar(char key, bool isControlKeyPressed)
        {
            hasInput = true;
            if (char.IsLetterOrDigit(key))
            {
                workingDigitsLength++;
                letters.Append(key);
            }
            else
            {
                return HandleChar(key);
            }
            return false;
        }
        /// <summary>
        /// Returns the words next to the caret, or null. With a working word that follows a valid
        /// flushed word and exactly one space, it returns both the pair and the single word. With
        /// no working word, it returns the last valid flushed word: its Letters when nothing
        /// follows it, or its text plus a space when the run is a single space.
        /// </summary>
        public string[] GetCurrentWords()
        {
            if (workingWord != null)
            { 
                string[] result; 
                // A last mark of 1 together with letters ending in a space means exactly one space
                // separates the flushed word from the working word.
                if (flushedWords.Count>0 && !flushedWords[flushedWords.Count-1].IsInvalid && markedPositions.Count > 0 && markedPositions[markedPositions.Count-1] == 1 && letters[letters.Length-1] == ' ') 
                { 
                    result = new string[2]; 
                    result[0] = flushedWords[flushedWords.Count-1] + " " + workingWord; 
                    result[1] = workingWord.ToString(); 
                    return result; 
                } 
                return new string[] { workingWord.ToString() }; 
            }
            if (flushedWords.Count > 0 && !flushedWords[flushedWords.Count - 1].IsInvalid)
            {
                if (workingDigitsLength == 0) return new string[] { flushedWords[flushedWords.Count - 1].Letters.ToString() };
                if (workingDigitsLength == 1 && letters[letters.Length - 1] == ' ')
                    return new string[] { flushedWords[flushedWords.Count - 1].ToString() + " " };
            }
            return null;
        }
        /// <summary>
        /// Replaces the typed input with keymap. Keymap is shaped by NormalizeString, given input's
        /// case by NormalizeUpper and a trailing space, then pushed as an undoable rule and
        /// reported. Finally input's characters are removed from state and keymap is re-parsed as
        /// if typed.
        /// </summary>
        public void InsertKeyMap(string input, string keymap)
        {
            keymap = NormalizeString(keymap);
            keymap = NormalizeUpper(input, keymap) + " ";
            undoMacroStack.Push(new ReplaceRule(input, keymap));
            CreateUndo(input, keymap);
            RemoveCurrentLetters(input.Length);
            ProcessString(keymap);
        }

        /// <summary>
        /// Undo chain. First, the newest rule on undoMacroStack whose result still ends the text is
        /// reversed; rules that no longer match are popped and dropped. If none matches and there
        /// is no working word, a key restore is undone, or else the last flushed word's
        /// transformation is undone. With a working word, its own transformation is reverted
        /// instead.
        /// </summary>
        public void ClearLastMacro()
        {
            while (undoMacroStack.Count > 0)
            {
                var lastUndoRule = undoMacroStack.Pop();
                var by = lastUndoRule.By;
                // A result ending in a letter or digit means the run typed after it must be cut
                // off for the comparison and then carried over to both sides. Example: rule "ko"
                // to "không" with text ending "không " and run length 1 compares against
                // "...không", then swaps "không " for "ko ".
                var isLetterOrDigit = char.IsLetterOrDigit(by[by.Length - 1]);
                if (ToString(isLetterOrDigit).EndsWith(by))
                {
                    string key;
                    string value;
                    if (isLetterOrDigit)
                    {
                        var trailingDigits = letters.ToString(letters.Length - workingDigitsLength, workingDigitsLength);
                        key = by + trailingDigits;
                        value = lastUndoRule.Replace + trailingDigits;
                    }
                    else
                    {
                        key = by;
                        value = lastUndoRule.Replace;
                    }
                    CreateUndo(key, value);
                    RemoveCurrentLetters(key.Length);
                    ProcessString(value);
                    return;
                }
            }
            if (workingWord == null)
            {
                // Undoes a key restore: the word as it was before restoring is put back. If it had
                // letters past a valid syllable or a valid first letter it becomes the working word again so typing
                // can go on; otherwise it is put back as a flushed word.
                if (lastRestoringWord != null)
                {
                    // The restored word is taken to be the last flushed one. replace is its
                    // current text plus the trailing run, and all of it is cut from letters before
                    // the old word is put back.
                    var cur = flushedWords[flushedWords.Count - 1];
                    var workingDigits = letters.ToString(letters.Length - workingDigitsLength, workingDigitsLength);
                    var replace = cur + workingDigits;
                    var keepAsWorkingWord = lastRestoringWord.InvalidLength > 0 || lastRestoringWord.IsChuCaiDauHopLe();
                    var by = keepAsWorkingWord ? lastRestoringWord.GetText() : lastRestoringWord + workingDigits;
                    CreateUndo(replace, by);
                    var removeLength = replace.Length;
                    letters.Remove(letters.Length - removeLength, removeLength);
                    if (flushedWords.Count > 0)
                        flushedWords.RemoveAt(flushedWords.Count - 1);

                    if (keepAsWorkingWord)
                    {
                        // The run was part of replace and is not added back on this path, so the
                        // run count drops to zero to match letters.
                        workingDigitsLength = 0;
                        workingWord = lastRestoringWord;
                        workingWord.CalculateModifiedPosition();
                    }
                    else
                    {
                        letters.Append(by);
                        flushedWords.Add(lastRestoringWord);
                    }
                    lastRestoringWord = null;
                    return;
                }
                // Otherwise a transformed last flushed word is restored in place. Its shaped text
                // plus the trailing run is swapped for the restored text plus the same run, and
                // the same Syllable object stays in flushedWords.
                if (flushedWords.Count <= 0) return;
                {
                    var lastFlushedWord = flushedWords[flushedWords.Count - 1];
                    if (lastFlushedWord.IsTransformed())
                    {
                        var trailingRun = letters.ToString(letters.Length - workingDigitsLength, workingDigitsLength);
                        var shapedText = lastFlushedWord + trailingRun;
                        lastFlushedWord.Restore();
                        var restoredText = lastFlushedWord + trailingRun;
                        CreateUndo(shapedText, restoredText);
                        var removeLength = shapedText.Length;
                        letters.Remove(letters.Length - removeLength, removeLength);
                        letters.Append(restoredText);
                    }
                }
            }
            else
            {
                // The snapshot is taken first, so UpdateCurrentWord can report the old text
                // against the restored one.
                lastWorkingWord = workingWord.Clone();
                UpdateCurrentWord();
            }
        }

        /// <summary>
        /// Deletes the last word-like chunk of the full text, trailing spaces included. Example:
        /// "xin chào  " removes "chào  ", which is 6 characters.
        /// </summary>
        public void RemoveLastWord()
        {
            var currentWord = FilterSpace(ToString(false));
            if (currentWord.Length <= 0) return;
            CreateUndo(currentWord, string.Empty);
            RemoveCurrentLetters(currentWord.Length);
        }

        /// <summary>
        /// Returns the last run of same-class characters (letters/digits, or the rest) plus any
        /// trailing spaces.
        /// </summary>
        private static string FilterSpace(string s)
        {
            if (string.IsNullOrEmpty(s)) return string.Empty;

            var isLetterOrDigit = false;
            var tailLength = 0;
            int i;
            for (i = s.Length - 1; i >= 0; i--)
            {
                tailLength++;
                if (s[i] != ' ')
                {
                    isLetterOrDigit = char.IsLetterOrDigit(s[i]);
                    break;
                }
            }
            // If only index 0 was non-space, the loop below is skipped and tailLength already counts it.
            if (i > 0)
            {
                i--;
                for (; i >= 0; i--)
                {
                    // The walk back stops at a space or a change of class. Example: "abc!!" gives
                    // "!!", because 'c' is a letter and '!' is not.
                    if (s[i] == ' ' || isLetterOrDigit != char.IsLetterOrDigit(s[i])) break;
                    tailLength++;
                }
            }
            // A string of only spaces leaves tailLength equal to its length, so the whole string
            // comes back.
            if (tailLength != 0) return s.Substring(s.Length - tailLength);

            return string.Empty;
        }

        // Remove chars, character by character
        private void RemoveCurrentLetters(int numChars)
        {
            // Walks back from the end. The trailing run is trimmed first; once it is empty, the
            // working word is dropped whole (after reopening the last flushed word if needed) and
            // its start mark is popped, which may restore an earlier run. A word counts in full
            // even if numChars ends inside it, so numChars can go below zero and end the loop.
            while (numChars > 0)
            {
                if (workingDigitsLength > 0)
                {
                    var removeLengths = Math.Min(numChars, workingDigitsLength);
                    numChars -= removeLengths;
                    workingDigitsLength -= removeLengths;
                    letters.Remove(letters.Length - removeLengths, removeLengths);
                    continue;
                }
                if (workingWord == null)
                {
                    ReopenLastFlushedWord();
                }
                if (workingWord != null)
                {
                    numChars -= workingWord.Letters.Length;
                    workingWord = null;
                    lastRestoringWord = null;
                    PopMarkedPosition();
                }
            }
        }

        /// <summary>
        /// Parses inserted text as if typed. Each letter run becomes a syllable: every run but the
        /// last is flushed, and the last becomes workingWord. Each run start pushes the current run
        /// length onto markedPositions. Example: " ab,c" from run 0 gives run 1, mark 1, flushed
        /// "ab", run 1, mark 1, working word "c", and letters gains " ab,".
        /// </summary>
        public void ProcessString(string s)
        {
            var lastBreakIndex = -1;
            for (var i = 0; i < s.Length; i++)
                if (char.IsLetter(s[i]))
                {
                    if (lastBreakIndex >= 0) continue;
                    lastBreakIndex = i;
                    markedPositions.Add(workingDigitsLength);
                    workingDigitsLength = 0;
                }
                else if (lastBreakIndex < 0)
                {
                    workingDigitsLength++;
                }
                else
                {
                    flushedWords.Add(CreateSyllable(s.Substring(lastBreakIndex, i - lastBreakIndex)));
                    lastBreakIndex = -1;
                    // The non-letter that ended the run starts the new trailing run at 1. Later
                    // non-letters go through the branch above and keep counting.
                    workingDigitsLength = 1;
                }
            if (lastBreakIndex < 0)
                letters.Append(s);
            else
            {
                workingWord = CreateSyllable(s.Substring(lastBreakIndex, s.Length - lastBreakIndex));
                // Only the text before the last run goes into letters, because the working word is
                // never stored there.
                letters.Append(s.Remove(lastBreakIndex));
            }
            hasInput = true;
        }

        /// <summary>
        /// Handles backspace. It returns true only when the working word's own Backspace changed
        /// earlier letters (ModifiedPosition &gt;= 0); then keepLength + 1 old characters are
        /// replaced by the new tail. Example: old length 5, ModifiedPosition 2, new length 4 gives
        /// keepLength 2, so 3 old characters are replaced by the 2 from index 2. Inside the
        /// trailing run, one character is removed and nothing is reported.
        /// </summary>
        public bool UndoWorkingStringLastModify()
        {
            if (workingDigitsLength > 0)
            {
                workingDigitsLength--;
                letters.Length--;
                // Emptying the run means letters now ends with a flushed word, so that word
                // becomes the working word again.
                if (workingDigitsLength == 0)
                    ReopenLastFlushedWord();
            }
            else
            {
                if (workingWord == null)
                    ReopenLastFlushedWord();
                if (workingWord != null)
                {
                    // An edited word leaves no key restore for ClearLastMacro to undo.
                    lastRestoringWord = null;
                    workingWord.ResetModification();
                    lastWorkingWord = workingWord.Clone();

                    // Backspace returning true means the word is now empty. It is dropped and its
                    // start mark popped, which may reopen the word before it.
                    if (workingWord.Backspace())
                    {
                        workingWord = null;
                        PopMarkedPosition();
                        CreateUndo(1, null);
                    }
                    else if (workingWord.ModifiedPosition >= 0)
                    {
                        var keepLength = workingWord.Letters.Length - workingWord.ModifiedPosition;
                        CreateUndo(keepLength + 1, workingWord.Letters.ToString(workingWord.ModifiedPosition, keepLength));
                        return true;
                    }
                    else
                        CreateUndo(1, null);
                }
            }
            return false;
        }

        /// <summary>
        /// Dispatches on state: no working word, invalid word, key not in KeyMap, a Thoat key, a
        /// pending escape, or a KeyMap function. The shared tail then commits or drops the pending
        /// key, splits continuous words and reports the rewritten tail.
        /// </summary>
        private bool ProcessChar(char key, bool isControlKeyPressed)
        {
            var lower = char.ToLower(key);
            var result = false;
            if (workingWord == null)
            {
                bool treatLikeVietnameseSymbol;
                // With no word yet, a mapped key starts a word only if it yields a string or its
                // function lies in the enum range UOA_ƯƠĂ__Ư to _ƯƠ, so this depends on that enum
                // order. Other mapped keys fall to the letter or non-letter branches below.
                if (!isControlKeyPressed && KeyMap.ContainsKey(lower))
                {
                    var keySetting = KeyMap[lower];
                    treatLikeVietnameseSymbol = keySetting.UseStringValue ||
                                                (keySetting.BasicKeyFunction >= BasicKeyFunction.UOA_ƯƠĂ__Ư &&
                                                 keySetting.BasicKeyFunction <= BasicKeyFunction._ƯƠ);
                }
                else
                    treatLikeVietnameseSymbol = false;
                if (treatLikeVietnameseSymbol)
                {
                    StartNewWord();
                    workingWord.SetPending(key, lower);
                    result = ProcessKey(KeyMap[lower]);
                }
                else if (char.IsLetter(key))
                {
                    StartNewWord();
                    workingWord.SetPending(key, lower);
                    result = workingWord.CommitPending();
                }
                else
                {
                    // A non-letter with no word is added to the trailing run.
                    workingDigitsLength++;
                    letters.Append(key);
                }
            }
            else if (workingWord.IsInvalid)
            {
                // Once a word is invalid, it takes letters and digits raw. Any other key ends it
                // through HandleChar.
                if (char.IsLetterOrDigit(key))
                {
                    workingWord.ResetModification();
                    workingWord.AppendInvalid(key, lower);
                }
                else
                {
                    HandleChar(key);
                }
            }
            else if (!KeyMap.ContainsKey(lower))
            {
                isEscapePending = false;
                result = Append(key, lower);
            }
            else if (!isControlKeyPressed && !KeyMap[lower].UseStringValue && KeyMap[lower].BasicKeyFunction == BasicKeyFunction.Thoat)
            {
                // The first Thoat key is swallowed (returns true) and sets isEscapePending. A
                // second one is typed as itself.
                if (isEscapePending)
                {
                    isEscapePending = false;
                    result = Append(key, lower);
                }
                else
                {
                    isEscapePending = true;
                    return true;
                }
            }
            else if (isEscapePending)
            {
                // The key after a Thoat is typed literally, skipping its KeyMap function.
                isEscapePending = false;
                result = Append(key, lower);
            }
            else
            {
                // The snapshot is taken before the function runs, so the diff below compares
                // against the unchanged word. With control pressed, the key is appended as a
                // letter instead of running its function.
                workingWord.ResetModification();
                lastWorkingWord = workingWord.Clone();
                workingWord.SetPending(key, lower);
                if (isControlKeyPressed)
                    result = Append(key, lower);
                else
                {
                    result = ProcessKey(KeyMap[lower]);

                }
            }


            if (workingWord != null)
            {
                var mustHandleKeyDirectly = false;
                // When CanGoiXuLyKyTu is true, the pending key is committed if it is a letter or
                // digit. Otherwise it is dropped and, after the diff is reported, handled again
                // through HandleChar as a separator.
                if (workingWord.CanGoiXuLyKyTu)
                {
                    if (char.IsLetterOrDigit(key))
                    {
                        result = workingWord.CommitPending();
                    }
                    else
                    {
                        workingWord.DropPending();
                        mustHandleKeyDirectly = true;
                    }
                }
                var isContinuousWord=false;
                var isContinuousWordStart = false;
                // In continuous typing, a word with letters past its valid syllable ends there. If it is longer than
                // one character, the last key is taken off and typed again as the start of the
                // next word.
                if (AllowContinuousWords && workingWord.InvalidLength > 0)
                {
                    isContinuousWord = true;
                    if (workingWord.Letters.Length>1)
                        isContinuousWordStart = true;
                }

                // Taking the last key off here is what lets ProcessContinuousWord feed it back as
                // the first key of the next word.
                if (isContinuousWordStart)
                    workingWord.RemoveLast();
                // keepLength is how much of the old word, from ModifiedPosition on, the display
                // shows. When result is true, the whole new tail replaces it. When result is
                // false, the new word's last letter is left out of the tail, unless the key was
                // dropped or the word ran past a valid syllable. Example: old length 3,
                // ModifiedPosition 1, new length 4, result false gives keepLength 2 and a
                // 2-character tail from index 1.
                if (workingWord.ModifiedPosition >= 0)
                {
                    var keepLength = lastWorkingWord.Letters.Length - workingWord.ModifiedPosition;
                    if (result)
                    {
                        var syllableLength = workingWord.Letters.Length - workingWord.ModifiedPosition;
                        CreateUndo(keepLength, workingWord.Letters.ToString(workingWord.ModifiedPosition,  syllableLength));
                    }
                    else
                    {
                        int syllableLength;
                        if (mustHandleKeyDirectly || isContinuousWord)
                            syllableLength = workingWord.Letters.Length - workingWord.ModifiedPosition;
                        else
                            syllableLength = workingWord.Letters.Length - 1 - workingWord.ModifiedPosition;

                        CreateUndo(keepLength, workingWord.Letters.ToString(workingWord.ModifiedPosition, syllableLength));
                    }

                }
                // The dropped key goes through separator handling, and HandleChar's result is
                // ignored.
                if (mustHandleKeyDirectly)
                {
                    HandleChar(key);
                    return false;
                }
                if (isContinuousWord)
                {
                    result = ProcessContinuousWord(key, isContinuousWordStart,isControlKeyPressed);
                }
            }
            return result;
        }

        /// <summary>
        /// Flushes the word that ran past a valid syllable. If its last key was taken off, that key
        /// goes through ProcessChar again with no working word, so it starts the next word.
        /// </summary>
        private bool ProcessContinuousWord(char key, bool isNewWord, bool isControlKeyPressed)
        {
            FlushCurrentWord();
            if (!isNewWord) return false;
            return ProcessChar(key,isControlKeyPressed);
        }

        /// <summary>
        /// A non-letter ends the word through HandleChar and returns false. Other keys get a fresh
        /// snapshot for the diff and are committed as plain letters.
        /// </summary>
        private bool Append(char key, char keyLower)
        {
            if (!char.IsLetterOrDigit(key))
            {
                HandleChar(key);
                return false;
            }
            workingWord.ResetModification();
            lastWorkingWord = workingWord.Clone();
            workingWord.SetPending(key, keyLower);
            return workingWord.CommitPending();
        }

        private bool ProcessKey(KeyFunctionValue keyFunction)
        {

            // Tone functions DauSac..DauNang must stay in the same order as Tone, since the tone is
            // the offset from DauSac.
            if (keyFunction.UseStringValue)
                return workingWord.TryAppend(keyFunction.StringValue);
            var basicFunc = keyFunction.BasicKeyFunction;
            if (basicFunc >= BasicKeyFunction.DauSac &&
                basicFunc <= BasicKeyFunction.DauNang)
                return workingWord.ApplyTone((Tone)(basicFunc - BasicKeyFunction.DauSac));
            // Each remaining function either toggles a mark on the word or appends fixed text, and
            // the call's return value becomes the key's result. An unlisted function returns
            // false.
            switch (basicFunc)
            {
                case BasicKeyFunction.XoaDauThanh:
                    return workingWord.RemoveTone();
                case BasicKeyFunction.D_Đ:
                    return workingWord.ToggleD();
                case BasicKeyFunction.A_Â:
                    return workingWord.ToggleACircumflex();
                case BasicKeyFunction.E_Ê:
                    return workingWord.ToggleECircumflex();
                case BasicKeyFunction.O_Ô:
                    return workingWord.ToggleOCircumflex();
                case BasicKeyFunction.AEO_ÂÊÔ:
                    return workingWord.ToggleCircumflex();
                case BasicKeyFunction.UO_ƯƠ:
                    return workingWord.ToggleHorn();
                case BasicKeyFunction.UOA_ƯƠĂ:
                    return workingWord.ToggleHornOrBreve();
                case BasicKeyFunction.A_Ă:
                    return workingWord.ToggleABreve();
                case BasicKeyFunction.U_Ư:
                    return workingWord.ToggleUHorn();
                case BasicKeyFunction.O_Ơ:
                    return workingWord.ToggleOHorn();
                case BasicKeyFunction.UOA_ƯƠĂ__Ư:
                    return workingWord.ApplyW();
                case BasicKeyFunction.__đ:
                    return workingWord.TryAppend("đ");
                case BasicKeyFunction.__â:
                    return workingWord.TryAppend("â");
                case BasicKeyFunction.__ă:
                    return workingWord.TryAppend("ă");
                case BasicKeyFunction.__ê:
                    return workingWord.TryAppend("ê");
                case BasicKeyFunction.__ô:
                    return workingWord.TryAppend("ô");
                case BasicKeyFunction.__ơ:
                    return workingWord.TryAppend("ơ");
                case BasicKeyFunction.__ư:
                    return workingWord.TryAppend("ư");
                case BasicKeyFunction.__ươ:
                    return workingWord.TryAppend("ươ");
                case BasicKeyFunction._Đ:
                    return workingWord.TryAppend("Đ");
                case BasicKeyFunction._Â:
                    return workingWord.TryAppend("Â");
                case BasicKeyFunction._Ă:
                    return workingWord.TryAppend("Ă");
                case BasicKeyFunction._Ê:
                    return workingWord.TryAppend("Ê");
                case BasicKeyFunction._Ô:
                    return workingWord.TryAppend("Ô");
                case BasicKeyFunction._Ơ:
                    return workingWord.TryAppend("Ơ");
                case BasicKeyFunction._Ư:
                    return workingWord.TryAppend("Ư");
                case BasicKeyFunction._ƯƠ:
                    return workingWord.TryAppend("ƯƠ");
            }
            return false;
        }

        /// <summary>
        /// Handles a separator key c (or 0). An empty working word is discarded first. Then, in
        /// order: advanced shortcut, plain shortcut, corrections and key restore on the working
        /// word; finally the word is flushed and c is appended to the run, unless result is true.
        /// </summary>
        public bool HandleChar(char c)
        {
            var result = false;
            var isExpanded = false;
            if (workingWord != null && workingWord.Letters.Length == 0)
            {
                workingWord = null;
                PopMarkedPosition();
            }
            if (IsAdvancedMacroEnabled && HandleMacro())
                isExpanded = true;
            else if (IsMacroEnabled)
            {
                // The word is flushed so GetMacro can match against letters. If no shortcut
                // matches and nothing follows the word, it is reopened, so the corrections below
                // still see it as the working word.
                FlushCurrentWord();
                var matchedMacro = GetMacro();
                if (matchedMacro == null)
                {
                    if (workingDigitsLength == 0)
                        ReopenLastFlushedWord();
                }
                else
                {
                    // The matched text is shaped, pushed for ClearLastMacro, reported, removed
                    // from state and re-parsed. With ChanPhimKhiGoTat on, a space or 0 sets result
                    // true, so c is not stored.
                    matchedMacro.By = NormalizeString(matchedMacro.By);
                    undoMacroStack.Push(matchedMacro);
                    CreateUndo(matchedMacro.Replace, matchedMacro.By);
                    RemoveCurrentLetters(matchedMacro.Replace.Length);

                    ProcessString(matchedMacro.By);
                    if ((c == 0 || c == ' ') && ChanPhimKhiGoTat) result = true;
                    isExpanded = true;
                }
            }
            if (!isExpanded && workingWord != null)
            {
                Syllable previousWord = null;
                if (flushedWords.Count > 0)
                    previousWord = flushedWords[flushedWords.Count - 1];
                // Both words are cloned before correction, so the undo text can show them as
                // typed.
                lastWorkingWord = workingWord.Clone();
                Syllable uncorrectedPrevious = null;
                if (previousWord != null)
                    uncorrectedPrevious = previousWord.Clone();
                // Auto-correct
                if (flushedWords.Count > 0)
                    for (var i = Math.Max(flushedWords.Count - 2, 0); i < flushedWords.Count; i++)
                        flushedWords[i].ResetModification();
                // Modification marks on the last two flushed words and the working word are reset,
                // so any ModifiedPosition >= 0 below comes only from this pass.
                workingWord.ResetModification();
                if (!workingWord.IsInvalid)
                {
                    // The steps run in order (initial shortcut, final shortcut, automatic Sac
                    // tone, then compound or single-word checks), and each one sees the word as
                    // the step before left it.
                    AutoCorrectInitialSyllable(workingWord);
                    AutoCorrectFinalSyllable(workingWord);
                    if (TuThemDauSac && workingWord.Tone == Tone.None && workingWord.FinalLength > 0 && VietnameseChars.IsStopFinal(workingWord.GetFinal()))
                        workingWord.ApplyTone(Tone.Sac);
                    AutoCorrectCompoundWord(workingWord,previousWord);
                }
                // Restore applies only to a word that has a vowel, was transformed, and is either
                // marked invalid or, with dictionary checking on, missing from WordList.
                // lastRestoringWord keeps the pre-restore snapshot for ClearLastMacro.
                if (RestoreMisspelledWord && workingWord.HasVowel && workingWord.IsTransformed() &&
                    (workingWord.IsMarkedAndInvalid() || (CheckSpellingUsingDictionary && !WordList.Contains(workingWord.GetLowerText()))))
                {
                    lastRestoringWord = lastWorkingWord;
                    UpdateCurrentWord();
                }
                else if (previousWord != null && previousWord.ModifiedPosition >= 0)
                {
                    // A compound fix changed the previous word. The undo covers both words and the
                    // single space between them. letters is rewritten by cutting the old previous
                    // word plus the space and appending the fixed one; the working word stays
                    // outside letters.
                    var replace = uncorrectedPrevious + " " + lastWorkingWord;
                    var by = previousWord + " " + workingWord;
                    CreateUndo(replace, by);
                    undoMacroStack.Push(new ReplaceRule(replace, by));

                    var removeLength = uncorrectedPrevious.Letters.Length + 1;
                    letters.Remove(letters.Length - removeLength, removeLength);
                    letters.Append(previousWord.ToString());
                    letters.Append(' ');
                }
                else if (workingWord.ModifiedPosition >= 0)
                {
                    // Only the working word changed, so its old tail from ModifiedPosition is
                    // replaced by the new one.
                    var keepLength = lastWorkingWord.Letters.Length - workingWord.ModifiedPosition;
                    var removeLength = workingWord.ModifiedPosition;
                    CreateUndo(keepLength, workingWord.Letters.ToString(removeLength, workingWord.Letters.Length - removeLength));
                }
            }
            if (result)
            {
                // With result true, c is not stored. If no working word remains and nothing
                // follows the last flushed word, that word is reopened as the working word.
                if (workingWord == null)
                    if (workingDigitsLength == 0)
                        ReopenLastFlushedWord();
            }
            else
            {
                // On the normal path, the word is flushed and c joins the trailing run.
                FlushCurrentWord();
                workingDigitsLength++;
                letters.Append(c);
            }
            return result;
        }

        /// <summary>
        /// Turns a shortcut initial (f, j, w) into ph, gi or qu only when the composer accepts the
        /// spelling with the middle vowel.
        /// </summary>
        private void AutoCorrectInitialSyllable(Syllable currentWord)
        {
            if (IsInitialSyllableMacroEnabled && currentWord.InitialLength > 0)
            {
                // Example: initial f is index 0, so ph is tried against the word's middle vowel.
                var impliedInitialSyllableIndex = Array.IndexOf(initMacroInitialSyllables, currentWord.GetInitial());
                if (impliedInitialSyllableIndex >= 0 &&
                    SyllableComposer.CanCombineInitialVowel(initMacroFinalSyllables[impliedInitialSyllableIndex],
                        currentWord.GetMiddle()))
                    currentWord.ReplaceInitial(initMacroFinalSyllables[impliedInitialSyllableIndex]);
            }
        }

        /// <summary>
        /// Same for a shortcut final (g, h, k) into ng, nh or ch, checked with the initial and
        /// middle vowel.
        /// </summary>
        private void AutoCorrectFinalSyllable(Syllable currentWord)
        {
            if (IsFinalSyllableMacroEnabled && currentWord.FinalLength > 0)
            {
                // Example: final k is index 2, so ch is tried with the word's initial and middle.
                var impliedFinalSyllableIndex = Array.IndexOf(finalMacroInitialSyllables, currentWord.GetFinal());
                if (impliedFinalSyllableIndex >= 0 &&
                    SyllableComposer.IsValidSyllable(currentWord.GetInitial(), currentWord.GetMiddle(),
                                                finalMacroFinalSyllables[impliedFinalSyllableIndex]))
                    currentWord.ReplaceFinal(finalMacroFinalSyllables[impliedFinalSyllableIndex]);
            }
        }

        /// <summary>
        /// Scans Macros in order and returns the first rule whose Replace ends letters at a word
        /// boundary. The returned rule holds the text as typed and a By adjusted for case only when
        /// IgnoreMacroCase is on. All-caps input gives an all-caps By; a capitalised first letter
        /// capitalises a lowercase first letter of By.
        /// </summary>
        private ReplaceRule GetMacro()
        {
            for (var i = 0; i < Macros.Length; i++)
            {
                var macro = Macros[i];
                var findString = macro.Replace;
                var length = findString.Length;
                if (length <= letters.Length)
                    if (letters.Length == length || !char.IsLetterOrDigit(letters[letters.Length - 1 - length]))
                    {
                        var key = letters.ToString(letters.Length - length, length);
                        if (key.Equals(findString, IgnoreMacroCase?StringComparison.CurrentCultureIgnoreCase:StringComparison.CurrentCulture))
                        {
                            var isAllUpper = key.IsAllUpper();
                            var by = IgnoreMacroCase && isAllUpper ? macro.By.ToUpper() : macro.By;
                            if (IgnoreMacroCase && !isAllUpper && char.IsLetter(by[0]) && char.IsLower(by[0]) && char.IsLetter(key[0]) && char.IsUpper(key[0]))
                            {
                                var chars = by.ToCharArray();
                                chars[0] = char.ToUpper(chars[0]);
                                by = new string(chars);
                            }
                            // A new rule is returned, so HandleChar's shaping of By does not
                            // change the stored Macros entry.
                            return new ReplaceRule(key, by);
                        }
                    }
            }
            return null;
        }

        /// <summary>
        /// Shapes every letter run in s into a syllable and keeps other characters. A run with no
        /// letters past a valid syllable that forms a valid word gets RelocateTone.
        /// </summary>
        public string NormalizeString(string s)
        {
            var sb = new StringBuilder();
            var lastStartIndex = -1;
            for (var i = 0; i < s.Length; i++)
            {
                if (char.IsLetter(s[i]))
                {
                    if (lastStartIndex < 0)
                        lastStartIndex = i;
                    continue;
                }
                if (lastStartIndex >= 0)
                {
                    var processor = CreateSyllable(s.Substring(lastStartIndex, i - lastStartIndex));
                    if (processor.InvalidLength == 0 && processor.IsValidSyllable())
                        processor.RelocateTone();
                    sb.Append(processor.ToString());
                    lastStartIndex = -1;
                }
                // Each non-letter is copied through and ends the current letter run.
                sb.Append(s[i]);
            }
            if (lastStartIndex >= 0)
            {
                var processor = CreateSyllable(s.Substring(lastStartIndex, s.Length - lastStartIndex));
                // The last run skips the InvalidLength check that earlier runs have.
                if (processor.IsValidSyllable())
                    processor.RelocateTone();
                sb.Append(processor.ToString());
            }
            return sb.ToString();
        }

        private Syllable CreateSyllable(string s)
        {
            // Every parsed syllable takes the current tone-placement setting, so it renders like
            // typed words.
            return new Syllable(SyllableComposer, s) { UseAlternativeTonePlacing = UseAlternativeTonePlacing };
        }

        /// <summary>
        /// Compound check, run only when both words are joined by exactly one space and the
        /// previous word has no letters past a valid syllable. The word before them is checked first; if "prevPrev
        /// prev" is a known compound, prev is left alone. Otherwise, if "prev current" is not
        /// known, one swap of initial, then final, then tone is tried, and the first that works is
        /// kept. If no compound fix is made, a single word that is not in WordList gets a
        /// substitution of initial, then final, then tone.
        /// </summary>
        private void AutoCorrectCompoundWord(Syllable currentWord, Syllable prevWord)
        {
            if (CorrectMisspelledCompoundWord &&
                prevWord != null && markedPositions.Count > 0 &&
                prevWord.InvalidLength == 0 && markedPositions[markedPositions.Count - 1] == 1 && letters[letters.Length - 1] == ' ')
            {
                var dictionary = dictionaryLoader.Dictionary;
                var corrected = false;
                if (flushedWords.Count > 1 && markedPositions.Count > 1)
                {
                    var prevPrevWord = flushedWords[flushedWords.Count - 2];
                    // letters ends with prevWord's Letters followed by one space, so this index is
                    // the character just before prevWord, which must be the single space after the
                    // word before it.
                    if (prevPrevWord.InvalidLength == 0 && markedPositions[markedPositions.Count - 2] == 1 &&
                        letters[letters.Length - 1 - prevWord.Letters.Length - 1] == ' ')
                        corrected =
                            dictionary.Contains(string.Format("{0} {1}",prevPrevWord, prevWord));
                }
                if (!corrected)
                {
                    var input = string.Format("{0} {1}", prevWord, currentWord);
                    if (!dictionary.Contains(input))
                    {
                        // The mark is reset before swapping, so a changed prevWord shows
                        // ModifiedPosition >= 0, which HandleChar uses to rewrite it in letters.
                        prevWord.ResetModification();

                        if (SwapInitialSyllable(prevWord) || SwapFinalSyllable(prevWord) ||
                            SwapTone(prevWord))
                        {
                            // Replace is the pair as typed and By is the corrected pair;
                            // ClearLastMacro looks for By at the end of the text.
                            undoMacroStack.Push(new ReplaceRule(input, string.Format("{0} {1}", prevWord, currentWord)));
                            return;
                        }
                    }
                }
            }
            // The single-word path runs when the compound path made no change, and tries initial,
            // then final, then tone against WordList.
            if (CorrectMisspelledSingleWord && currentWord.IsValidSyllable() && !WordList.Contains(currentWord.GetLowerText()))
            {
                var originalWord = currentWord.ToString();
                if (SubstituteInitialSyllable(currentWord) || SubstituteFinalSyllable(currentWord) ||
                    SubstituteTonePosition(currentWord))
                    undoMacroStack.Push(new ReplaceRule(originalWord, currentWord.ToString()));
            }
        }

        /// <summary>
        /// Uses the workingWord field as the current word (HandleChar passes that same object as
        /// currentWord). Tries fixing the current word's initial, then the previous word's, then
        /// both, and keeps the first pair found in the compound dictionary. Example: prev "sinh"
        /// and current "đẹp" test "xinh đẹp".
        /// </summary>
        private bool SwapInitialSyllable(Syllable prevWord)
        {
            var dictionary = dictionaryLoader.Dictionary;
            var impliedIndex = Array.IndexOf(confusedInitialSyllables, workingWord.GetInitial());
            if (impliedIndex >= 0 &&
                dictionary.Contains(string.Format("{0} {1}{2}", prevWord, correctedInitialSyllables[impliedIndex], workingWord.GetRhyme())))
            {
                workingWord.ReplaceInitial(correctedInitialSyllables[impliedIndex]);
                return true;
            }
            var impliedIndex2 = Array.IndexOf(confusedInitialSyllables, prevWord.GetInitial());
            if (impliedIndex2 >= 0 &&
                dictionary.Contains(string.Format("{0}{1} {2}", correctedInitialSyllables[impliedIndex2], prevWord.GetRhyme(), workingWord)))
            {
                prevWord.ReplaceInitial(correctedInitialSyllables[impliedIndex2]);
                return true;
            }
            if (impliedIndex >= 0 && impliedIndex2 >= 0 &&
                dictionary.Contains(string.Format("{0}{1} {2}{3}",
                    correctedInitialSyllables[impliedIndex2], prevWord.GetRhyme(),
                    correctedInitialSyllables[impliedIndex], workingWord.GetRhyme())))
            {
                workingWord.ReplaceInitial(correctedInitialSyllables[impliedIndex]);
                prevWord.ReplaceInitial(correctedInitialSyllables[impliedIndex2]);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Same three tries for finals: the word's initial and middle plus the corrected final form
        /// the candidate. Example: a current word ending in c is tested with t.
        /// </summary>
        private bool SwapFinalSyllable(Syllable prevWord)
        {
            var dictionary = dictionaryLoader.Dictionary;
            var impliedIndex = Array.IndexOf(confusedFinalSyllables, workingWord.GetFinal());
            if (impliedIndex >= 0 &&
                dictionary.Contains(string.Format("{0} {1}{2}",
                                            prevWord, workingWord.GetInitialAndMiddle(),
                                            correctedFinalSyllables[impliedIndex])))
            {
                workingWord.ReplaceFinal(correctedFinalSyllables[impliedIndex]);
                return true;
            }

            var impliedIndex2 = Array.IndexOf(confusedFinalSyllables, prevWord.GetFinal());
            if (impliedIndex2 >= 0 &&
                dictionary.Contains(string.Format("{0}{1} {2}",
                                prevWord.GetInitialAndMiddle(), correctedFinalSyllables[impliedIndex2], workingWord)))
            {
                prevWord.ReplaceFinal(correctedFinalSyllables[impliedIndex2]);
                return true;
            }

            if (impliedIndex >= 0 && impliedIndex2 >= 0 &&
                dictionary.Contains(string.Format("{0}{1} {2}{3}",
                                            prevWord.GetInitialAndMiddle(), correctedFinalSyllables[impliedIndex2],
                                            workingWord.GetInitialAndMiddle(), correctedFinalSyllables[impliedIndex])))
            {
                workingWord.ReplaceFinal(correctedFinalSyllables[impliedIndex]);
                prevWord.ReplaceFinal(correctedFinalSyllables[impliedIndex2]);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Same three tries for the Hoi&lt;-&gt;Nga tone on each word's toned vowel. swappedCurrent and
        /// swappedPrev are only filled when their tone is in the list, and the last test needs both filled.
        /// </summary>
        private bool SwapTone(Syllable prevWord)
        {
            var dictionary = dictionaryLoader.Dictionary;
            var swappedCurrent = new StringBuilder();
            var swappedPrev = new StringBuilder();
            var currentToneIndex = Array.IndexOf(restoreSourceTones, workingWord.Tone);
            if (currentToneIndex >= 0)
            {
                swappedCurrent.Append(workingWord.LowerLetters.ToString());
                // The toned vowel at TonePosition in the lowercase letters is replaced by the same
                // vowel with the other tone. This builds the candidate text without changing the
                // word.
                swappedCurrent[workingWord.TonePosition] = VietnameseChars.ApplyTone(workingWord.AccentedLetter, restoreTargetTones[currentToneIndex]);
                if (dictionary.Contains(string.Format("{0} {1}", prevWord, swappedCurrent)))
                {
                    workingWord.ChangeTone(restoreTargetTones[currentToneIndex]);
                    return true;
                }
            }
            var prevToneIndex = Array.IndexOf(restoreSourceTones, prevWord.Tone);
            if (prevToneIndex >= 0)
            {
                swappedPrev.Append(prevWord.LowerLetters.ToString());
                swappedPrev[prevWord.TonePosition] = VietnameseChars.ApplyTone(prevWord.AccentedLetter, restoreTargetTones[prevToneIndex]);
                if (dictionary.Contains(string.Format("{0} {1}", swappedPrev, workingWord)))
                {
                    prevWord.ChangeTone(restoreTargetTones[prevToneIndex]);
                    return true;
                }
            }
            if (currentToneIndex >= 0 && prevToneIndex >= 0 && dictionary.Contains(string.Format("{0} {1}", swappedPrev, swappedCurrent)))
            {
                workingWord.ChangeTone(restoreTargetTones[currentToneIndex]);
                prevWord.ChangeTone(restoreTargetTones[prevToneIndex]);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Swaps a confused initial only if the fixed word is in WordList. Example:
        /// "sinh" with s at index 0 is tried as "xinh".
        /// </summary>
        private bool SubstituteInitialSyllable(Syllable currentWord)
        {
            if (currentWord.InitialLength <= 0) return false;

            var impliedIndex = Array.IndexOf(confusedInitialSyllables, currentWord.GetInitial());

            if (impliedIndex < 0 || !WordList.Contains(correctedInitialSyllables[impliedIndex] + currentWord.GetRhyme()))
                return false;
            currentWord.ReplaceInitial(correctedInitialSyllables[impliedIndex]);
            return true;

        }

        /// <summary>
        /// Example: a word ending in n is tried with ng and kept only if WordList has the result.
        /// </summary>
        private bool SubstituteFinalSyllable(Syllable currentWord)
        {
            if (currentWord.FinalLength <= 0) return false;

            var impliedIndex = Array.IndexOf(confusedFinalSyllables, currentWord.GetFinal());

            if (impliedIndex < 0 || !WordList.Contains(currentWord.GetInitialAndMiddle() + correctedFinalSyllables[impliedIndex]))
                return false;
            currentWord.ReplaceFinal(correctedFinalSyllables[impliedIndex]);
            return true;

        }

        /// <summary>
        /// Swaps Hoi and Nga on the toned vowel, and keeps the change only if the lowercase result
        /// is in WordList.
        /// </summary>
        private bool SubstituteTonePosition(Syllable currentWord)
        {
            var impliedIndex = Array.IndexOf(restoreSourceTones, currentWord.Tone);
            if (impliedIndex < 0) return false;
            var b = new StringBuilder();
            b.Append(currentWord.LowerLetters.ToString());
            b[currentWord.TonePosition] = VietnameseChars.ApplyTone(currentWord.AccentedLetter, restoreTargetTones[impliedIndex]);
            if (!WordList.Contains(b.ToString())) return false;
            currentWord.ChangeTone(restoreTargetTones[impliedIndex]);
            return true;

        }

        /// <summary>
        /// Undoes the key transformations of the working word. The display is told to swap
        /// lastWorkingWord's text for the restored text only when Restore set a modified position,
        /// so callers must set lastWorkingWord first.
        /// </summary>
        private void UpdateCurrentWord()
        {
            if (!workingWord.IsTransformed()) return;
            workingWord.ResetModification();
            workingWord.Restore();
            if (workingWord.ModifiedPosition >= 0)
                CreateUndo(lastWorkingWord.ToString(), workingWord.ToString());
        }

        /// <summary>
        /// Handles advanced shortcuts. Only rules whose By holds '%' are checked, using an exact
        /// case-sensitive match at a word boundary, and the first match found wins.
        /// </summary>
        public bool HandleMacro()
        {
            if (workingWord != null && workingWord.Letters.Length == 0)
            {
                workingWord = null;
                PopMarkedPosition();
            }
            FlushCurrentWord();

            string findString = null;
            var by = string.Empty;

            foreach (var kvp in dynamicMacroDictionary)
            {
                if (kvp.Key.Length <= letters.Length &&
                    (letters.Length == kvp.Key.Length ||
                     !char.IsLetterOrDigit(letters[letters.Length - 1 - kvp.Key.Length])))
                {
                    var length = kvp.Key.Length;
                    var key = letters.ToString(letters.Length - length, length);
                    if (key.Equals(kvp.Key))
                    {
                        findString = kvp.Key;
                        by = kvp.Value;
                        break;
                    }
                }
            }
            if (findString != null)
            {
                var caretIndex = -1;
                var expandedRule = new ReplaceRule(findString, UseDynamicMacros(by, ref caretIndex));
                undoMacroStack.Push(expandedRule);

                CreateUndo(expandedRule.Replace, expandedRule.By);
                RemoveCurrentLetters(expandedRule.Replace.Length);
                ProcessString(expandedRule.By);
                // Count is the number of characters from the %| position to the end, not counting
                // carriage returns. Example: By "ab\r\ncd" with the caret at 2 gives 6 - 2 - 1 =
                // 3.
                if (caretIndex >= 0) macroContext.Count = expandedRule.By.Length - caretIndex - expandedRule.By.Substring(caretIndex).CountOf('\r');
                return true;
            }
            // With no match, the word flushed at the start is reopened when nothing follows it.
            if (workingDigitsLength == 0)
                ReopenLastFlushedWord();
            return false;
        }

        /// <summary>
        /// Expands % codes: %% gives %, %c inserts clipboard text (nothing without a provider or
        /// text), and %| records the caret and inserts nothing. %t and %d insert the current time
        /// and date. Any other code is looked up by growing prefixes in replaceMacroDictionary, and
        /// the shortest matching key's text is inserted without further expansion. A lone % at the
        /// end is copied as is.
        /// </summary>
        private string UseDynamicMacros(string s, ref int caretIndex)
        {
            var builder = new StringBuilder();
            for (var i = 0; i < s.Length; i++)
            {
                if (s[i] == '%' && i < s.Length - 1)
                {
                    i++;
                    switch (s[i])
                    {
                        case '%':
                            builder.Append(s[i]);
                            break;
                        case 'c':
                            {
                                if (clipboardTextProvider == null) break;
                                
                                var clipboardText = clipboardTextProvider.GetText();
                                if (string.IsNullOrEmpty(clipboardText)) break;

                                builder.Append(clipboardText);
                                break;
                            }
                        case '|':
                            caretIndex = builder.Length;
                            break;
                        case 't':
                            // Uses the current culture's short time pattern.
                            builder.Append(DateTime.Now.ToString("t"));
                            break;
                        case 'd':
                            builder.Append(DateTime.Now.ToString("d/MM/yyyy"));
                            break;
                        default:
                            var found = false;
                            for (var j = i + 1; j <= s.Length && !found; j++)
                            {
                                var key = s.Substring(i, j - i);
                                string value;
                                if (!replaceMacroDictionary.TryGetValue(key, out value)) continue;
                                builder.Append(value);
                                // Moves i to the key's last character; the loop's i++ then steps
                                // past it.
                                i += key.Length - 1;
                                found = true;
                            }
                            // With no matching key, the character after % is kept and the % itself
                            // is dropped.
                            if (!found)
                                builder.Append(s[i]);
                            break;
                    }
                }
                else
                    builder.Append(s[i]);
            }
            return builder.ToString();
        }

        /// <summary>
        /// Counts the letters of s up to and including the first lowercase one. If every letter is
        /// uppercase, by is upper-cased; otherwise a capitalised first character of s capitalises a
        /// lowercase first character of by. Example: "VN" gives all caps, while "Vn" capitalises
        /// only by's first letter.
        /// </summary>
        private static string NormalizeUpper(string s, string by)
        {
            var upper = 0;
            var allupper = 0;
            foreach (var c in from c in s where char.IsLetter(c) where upper == allupper select c)
            {
                upper++;
                if (char.IsUpper(c))
                    allupper++;
            }
            if (upper > 0 && upper == allupper)
                by = by.ToUpper();
            else if (char.IsLetter(by[0]) && char.IsLower(by[0]) && char.IsLetter(s[0]) && char.IsUpper(s[0]))
            {
                var chars = by.ToCharArray();
                chars[0] = char.ToUpper(chars[0]);
                by = new string(chars);
            }
            return by;
        }

        /// <summary>
        /// Reads the old tail from lastWorkingWord when it is set, else from the working word, else
        /// from letters.
        /// </summary>
        private string GetLastString(int count)
        {
            if (lastWorkingWord != null)
                return lastWorkingWord.Letters.ToString(lastWorkingWord.Letters.Length - count, count);
            if (workingWord != null)
                return workingWord.Letters.ToString(workingWord.Letters.Length - count, count);
            return letters.ToString(letters.Length - count, count);
        }
        #endregion
    }
}
