namespace A
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Text;
    using MineLor;
    
    /// <summary>
    /// Provides Autocomplete-Lookup-Suggestion-Search-Vietnam feature
    /// </summary>
    public sealed class SuggestionSearch
    {
        #region Trick
        /// <summary>
        /// Only filters longer than two characters are remembered; when the list reaches six
        /// entries the oldest three are dropped, so at most six are kept.
        /// </summary>
        const int kFailedFilterBatch = 3;
        //Filters that found nothing, so longer filters starting with them are skipped
        readonly List<string> failedFilters = new List<string>(kFailedFilterBatch * 2);
        #endregion
        
        #region Constant & static
        const string kMappedCharacters = " ABCDEGHIJKLMNOPQRSTUVWXZabcdefghijklmnopqrstuvwxyzÁÂÊÓÚÝàáâãèéêìíòóôõùúýĂăĐđĩũơưạảẤấầẩẫậắằẳẵặẹẻẽếềểễệỉịọỏỐốồổỗộớờởỡợụủứừửữựỳỵỷỹ";
        static readonly char[] kUnmarkedLowerCharacters;
        readonly static StringBuilder initialSoundBuilder;
        static SuggestionSearch()
        {
            initialSoundBuilder = new StringBuilder(4);
            //Get not marked lower characters
            kUnmarkedLowerCharacters = new char[kMappedCharacters[kMappedCharacters.Length - 1] + 1];
            foreach (var c in kMappedCharacters)
            {
                // Entries are filled only for characters listed in kMappedCharacters; every other
                // slot stays '\0' and so never equals a typed character.
                kUnmarkedLowerCharacters[c] = VietnameseChars.StripMarks(char.ToLower(c));
            }
        }
        #endregion
        
        #region Fields
        WordDictionary dictionarySource;
        string[] dictionaryPlainText;
        BitArray dictionaryPlainTextMarkedDict;
        string[] dictionaryInitialSound;
        bool dictionaryHasResultLimit;
        int[] resultGroups;
        string[] filters;
        int maxNumberOfResults;
        int[] results;
        Dictionary<string, List<int>> usedKeywords;
        #endregion
        #region Properties
        /// <summary>
        /// Gets or sets keywords for lookup. Include only printable characters (Letter/(Nd, Nl, No), Punctuation (Pc, Pd, Ps, Pe, Pi, Pf, Po))
        /// </summary>
        /// <value>
        /// The filters.
        /// </value>
        public string[] Filters
        {
            get { return filters; }
            set { filters = value; }
        }
        /// <summary>
        /// Gets or sets maximum results which each filter will be return. Set 0 for lookup all
        /// </summary>
        /// <value>
        /// The maximum results.
        /// </value>
        [SettingMember]
        public int MaxNumberOfResults
        {
            get { return maxNumberOfResults; }
            set { maxNumberOfResults = value; }
        }
        /// <summary>
        /// Gets the results from searching.
        /// </summary>
        /// <value>
        /// The results.
        /// </value>
        public int[] Results
        {
            get { return results; }
            private set { results = value; }
        }
        /// <summary>
        /// Remembers used keywords for speed by using dictionary-lookup instead of loop-search.
        /// </summary>
        public Dictionary<string, List<int>> UsedKeywords
        {
            get { return usedKeywords; }
            private set { usedKeywords = value; }
        }
        #endregion
        #region Init
        /// <summary>
        /// Initializes a new instance.
        /// </summary>
        public SuggestionSearch()
        {
            UsedKeywords = new Dictionary<string, List<int>>();
        }
        /// <summary>
        /// Readies the dictionary. The dictionary should not be changed or dictionaryInitialSound and dictionaryPlainTextMarkedDict also have to change consistence
        /// </summary>
        public void SetDictionary(WordDictionary wordDictionary)
        {
            this.dictionarySource = wordDictionary;
            this.dictionaryPlainText = wordDictionary.Words;
            this.dictionaryPlainTextMarkedDict = new BitArray(this.dictionaryPlainText.Length);
            //Initial
            this.dictionaryInitialSound = new string[dictionaryPlainText.Length];
            for (int x = 0; x < dictionaryPlainText.Length; x++)
            {
                string item = this.dictionaryPlainText[x];
                this.dictionaryInitialSound[x] = GetInitialSound(item);
                this.dictionaryPlainText[x] = item;
            }
        }
        #endregion
        #region Common
        /// <summary>
        /// Gets the unmarked lower initial of each word.
        /// </summary>
        /// <param name="source">The source.</param>
        static string GetInitialSound(string source)
        {
            initialSoundBuilder.Length = 0;
            // Requires a non-empty source, since source[0] is read first. Example: "ba con" gives
            // "bc" when both letters map to themselves in the table.
            initialSoundBuilder.Append(kUnmarkedLowerCharacters[source[0]]);
            // The loop stops one short of the end so source[i + 1] stays in range; a trailing
            // space adds no letter, and skipping i++ jumps over the letter just taken.
            for (int i = 1; i <= source.Length - 2; i++)
            {
                if (source[i] == ' ')
                {
                    initialSoundBuilder.Append(kUnmarkedLowerCharacters[source[i + 1]]);
                    i++;
                }
            }
            return initialSoundBuilder.ToString();
        }
        /// <summary>
        /// Gets the result item.
        /// </summary>
        /// <param name="index">The index.</param>
        /// <returns></returns>
        public string GetItem(int index)
        {
            return dictionaryPlainText[index];
        }
        #endregion
        #region Public
        
        /// <summary>
        /// Remember used keywords
        /// </summary>
        /// <param name="keyword">The keyword.</param>
        /// <param name="index">The index.</param>
        public void RememberKeyword(string keyword, int index)
        {
            List<int> indexes;
            // Keywords are compared as given; Search looks them up with the lowered filter, so a
            // keyword stored with capitals is never found there.
            if (UsedKeywords.ContainsKey(keyword))
            {
                indexes = UsedKeywords[keyword];
            }
            else
            {
                indexes = new List<int>();
                UsedKeywords.Add(keyword, indexes);
            }
            // The picked index moves to the front: IndexOf gives 0 when it is already first
            // (nothing to do), -1 when it is new (insert only), or a later position (remove, then
            // insert), so the list holds no duplicates.
            var mostUsedIndex = indexes.IndexOf(index);
            if (mostUsedIndex != 0)
            {
                if (mostUsedIndex > 0)
                {
                    indexes.RemoveAt(mostUsedIndex);
                }
                indexes.Insert(0, index);
            }
        }
        /// <summary>
        /// Searches with current filters in my dictionary. Results variable will be null if filters are not set
        /// </summary>
        public void Search()
        {
            if (filters == null)
            {
                Results = null;
                resultGroups = null;
            }
            else
            {
                // A limit of zero or less turns the result cap off.
                this.dictionaryHasResultLimit = MaxNumberOfResults > 0;
                var resultItems = new List<int>();
                var resultGroups = new List<int>();
                for (int i = 0; i < Filters.Length; i++)
                {
                    var filter = Filters[i];
                    // The group start is recorded before any skip, so a skipped filter still owns
                    // an empty group and groups stay aligned with Filters.
                    resultGroups.Add(resultItems.Count);
                    filter = filter.ToLower();
                    //Start-Trick
                    bool skipFilter = false;
                    // A filter that begins with an earlier filter that found nothing is skipped,
                    // because a longer prefix cannot match more. The stored filters live across
                    // calls and are never cleared when the dictionary changes.
                    if (filter.Length > 2)
                        foreach (string failedFilter in failedFilters)
                        {
                            if (filter.StartsWith(failedFilter))
                            {
                                skipFilter = true;
                                break;
                            }
                        }
                    if (skipFilter)
                        continue;
                    // Marks are cleared per filter, so the same item may show up again under
                    // another filter's group but only once inside one group.
                    dictionaryPlainTextMarkedDict.SetAll(false);
                    this.Search(resultItems, filter);
                    // Only this filter's own group is checked for emptiness, by comparing against
                    // its recorded start.
                    if (filter.Length > 2 && resultItems.Count - resultGroups[resultGroups.Count - 1] == 0)
                    {
                        if (failedFilters.Count == kFailedFilterBatch * 2)
                            failedFilters.RemoveRange(0, kFailedFilterBatch);
                        failedFilters.Add(filter);
                    }
                    if (this.dictionaryHasResultLimit)
                    {
                        // The cap counts across all groups, so later filters get nothing once
                        // earlier ones fill it.
                        if (resultItems.Count == MaxNumberOfResults)
                            break;
                    }
                }
                // A closing boundary makes resultGroups one longer than the groups actually
                // searched, so group i spans [resultGroups[i], resultGroups[i + 1]).
                resultGroups.Add(resultItems.Count);
                Results = resultItems.ToArray();
                this.resultGroups = resultGroups.ToArray();
            }
        }
        /// <summary>
        /// Gets filter number (result group) from result index, return 0 if errors.
        /// </summary>
        /// <param name="resultIndex">Index of the result.</param>
        /// <returns></returns>
        public int GetFilterIndex(int resultIndex)
        {
            // Stops at Length - 2 because each group is read together with the next boundary; an
            // index outside every group returns 0.
            for (int i = 0; i <= resultGroups.Length - 2; i++)
            {
                if (resultIndex >= resultGroups[i] && resultIndex < resultGroups[i + 1])
                    return i;
            }
            return 0;
        }
        /// <summary>
        /// Gets the filter of a resut item, resultIndex.
        /// </summary>
        /// <param name="resultIndex">Index of the result.</param>
        /// <returns></returns>
        public string GetFilter(int resultIndex)
        {
            return Filters[this.GetFilterIndex(resultIndex)];
        }
        #endregion
        #region Helper
        /// <summary>
        /// Adds result
        /// </summary>
        /// <param name="resultList">The result items.</param>
        /// <param name="index">The index to add.</param>
        private bool AddResult(List<int> resultList, int index)
        {
            resultList.Add(index);
            this.dictionaryPlainTextMarkedDict[index] = true;
            // Returns true only when the cap is on and this add reached it, which tells the caller
            // to stop.
            return dictionaryHasResultLimit && resultList.Count == MaxNumberOfResults;
        }
        /// <summary>
        /// Just search and add results
        /// </summary>
        /// <param name="resultList">The result items.</param>
        /// <param name="filter">The filter.</param>
        private void Search(List<int> resultList, string filter)
        {
            if (filter.Length < 2)
                return;
            if (UsedKeywords.ContainsKey(filter))
                foreach (int mostUsedIndex in UsedKeywords[filter])
                    if (AddResult(resultList, mostUsedIndex)) return;
            var filterLength = filter.Length;
            int rangeFirst;
            int rangeLast;
            // Narrows the scan to the range rangeFirst..rangeLast picked by the first character; if there
            // is no range, nothing is searched beyond the remembered picks.
            if (!dictionarySource.TryGetRange(filter[0], out rangeFirst, out rangeLast))
                return;
            if (!VietnameseChars.HasMarks(filter))
            {
                if (filter.IndexOf(' ') == -1)
                {
                    //Initial search part1
                    for (int i = rangeFirst; i <= rangeLast; i++)
                    {
                        // Items shorter than the filter are marked up front so the initials passes
                        // skip them; these marks are not results and later passes skip the items
                        // too. An item as long as the filter can still match it as one word.
                        if (this.dictionaryPlainText[i].Length < filterLength)
                            this.dictionaryPlainTextMarkedDict[i] = true;
                    }
                    //Initial search part2
                    if (filterLength <= 4)
                    {
                        for (int i = rangeFirst; i <= rangeLast; i++)
                        {
                            // Example: filter "bc" matches "ba con", whose initials are "bc".
                            if (!this.dictionaryPlainTextMarkedDict[i] && this.dictionaryInitialSound[i] == filter)
                                if (AddResult(resultList, i)) return;
                        }
                    }
                    //Spelling search
                    if (filterLength > 2)
                    {
                        SpellingSearch(resultList, filter, rangeFirst, rangeLast);
                        if (this.dictionaryHasResultLimit)
                        {
                            if (resultList.Count == MaxNumberOfResults)
                                return;
                        }
                    }
                    //First word sound search
                    if (filterLength < 4)
                    {
                        for (int i = rangeFirst; i <= rangeLast; i++)
                        {
                            // Initials that merely start with a short filter come after the exact
                            // initials, so exact matches rank first.
                            if (!this.dictionaryPlainTextMarkedDict[i] && this.dictionaryInitialSound[i].StartsWith(filter) && this.AddResult(resultList, i))
                                return;
                        }
                    }
                }
                else
                {
                    for (int i = rangeFirst; i <= rangeLast; i++)
                    {
                        if (!this.dictionaryPlainTextMarkedDict[i] && StartsWithIgnoreMarks(this.dictionaryPlainText[i], filter))
                            if (AddResult(resultList, i)) return;
                    }
                }
            }
            else
            {
                //Accent search
                var spaceCount = filter.CountOf(' ');
                // A trailing space is not a word boundary for counting, so "ba " counts as one
                // word.
                if (filter[filter.Length - 1] == ' ')
                    spaceCount--;
                var lastMarkedWord = LastMarkedWordIndex(filter);
                // When the marked word is the last or only one, a plain prefix compare that
                // ignores case but keeps marks is enough.
                if (spaceCount == 0 || lastMarkedWord == spaceCount)
                {
                    for (int i = rangeFirst; i <= rangeLast; i++)
                    {
                        if (!this.dictionaryPlainTextMarkedDict[i] && this.dictionaryPlainText[i].StartsWith(filter, StringComparison.CurrentCultureIgnoreCase) && this.AddResult(resultList, i))
                            return;
                    }
                }
                else
                {
                    //Marked words must match, the following words may lack marks
                    var markedPart = TakeWords(filter, lastMarkedWord + 1);
                    // Example: with "bà con" the marked part "bà" must match with its marks, while
                    // " con" is compared ignoring marks.
                    var restPart = filter.Substring(markedPart.Length);
                    for (int i = rangeFirst; i <= rangeLast; i++)
                    {
                        if (!this.dictionaryPlainTextMarkedDict[i] && this.dictionaryPlainText[i].StartsWith(markedPart, StringComparison.CurrentCultureIgnoreCase))
                        {
                            var rest = this.dictionaryPlainText[i].Substring(markedPart.Length);
                            if (StartsWithIgnoreMarks(rest, restPart) && this.AddResult(resultList, i))
                                return;
                        }
                    }
                }
            }
        }
        private void SpellingSearch(List<int> resultList, string filter, int rangeFirst, int rangeLast)
        {
            var filterLength = filter.Length;
            #region Cases one
            // Filters under eight characters first try matching the whole first word.
            if (filterLength < 8)
            {
                //First word search
                for (int i = rangeFirst; i <= rangeLast; i++)
                {
                    if (!this.dictionaryPlainTextMarkedDict[i] && FirstWordEquals(this.dictionaryPlainText[i], filter))
                        if (AddResult(resultList, i)) return;
                }
            }
            #endregion
            for (int i = rangeFirst; i <= rangeLast; i++)
            {
                if (!this.dictionaryPlainTextMarkedDict[i] && filter.StartsWith(this.dictionaryInitialSound[i]))
                {
                    // Treats the filter as initials followed by a spelled last word: for "bcon",
                    // initials "bc" leave "con", and " con" must end the item.
                    var expectation = " " + filter.Substring(this.dictionaryInitialSound[i].Length - 1);
                    if (EndsWithIgnoreMarks(this.dictionaryPlainText[i], expectation))
                        if (AddResult(resultList, i)) return;
                }
            }
            for (int i = rangeFirst; i <= rangeLast; i++)
            {
                if (!this.dictionaryPlainTextMarkedDict[i] && filter.StartsWith(this.dictionaryInitialSound[i]))
                {
                    var thisItem = this.dictionaryPlainText[i];
                    var dictLastWord = LastWord(thisItem);
                    // Writes back the same string it read, so the array is left unchanged.
                    this.dictionaryPlainText[i] = thisItem;
                    var expectation = filter.Substring(this.dictionaryInitialSound[i].Length - 1);
                    if (StartsWithIgnoreMarks(dictLastWord, expectation))
                        if (AddResult(resultList, i)) return;
                }
            }
            for (int i = rangeFirst; i <= rangeLast; i++)
            {
                if (!this.dictionaryPlainTextMarkedDict[i])
                    for (int j = 2; j <= Math.Min(filterLength - 1, 7); j++)
                    {
                        var thisItem = this.dictionaryPlainText[i];
                        if (StartsWithLength(thisItem, filter, j))
                        {
                            var expectation = filter.Substring(j);
                            if (AfterFirstWordStartsWith(thisItem, expectation))
                            {
                                if (AddResult(resultList, i)) return;
                                break;
                            }
                        }
                    }
            }
            for (int i = rangeFirst; i <= rangeLast; i++)
            {
                if (!this.dictionaryPlainTextMarkedDict[i])
                {
                    var thisItem = this.dictionaryPlainText[i];
                    if (StartsWithIgnoreMarks(thisItem, filter))
                        if (AddResult(resultList, i)) return;
                }
            }
        }
        /// <summary>
        /// Compares the specified characters ignoring marks and case of the first one.
        /// </summary>
        /// <param name="item">First char.</param>
        /// <param name="filter">Second char.</param>
        /// <returns></returns>
        static bool CharEquals(char item, char filter)
        {
            // Only the dictionary character is mapped, so the filter must already be lowercase and
            // unmarked for a match.
            return kUnmarkedLowerCharacters[item] == filter;
        }
        static bool EqualsIgnoreMarks(string source, string filter)
        {
            var len = filter.Length;
            if (source.Length != len)
                return false;
            len -= 1;
            for (int i = 0; i <= len; i++)
            {
                if (!CharEquals(source[i], filter[i]))
                    return false;
            }
            return true;
        }
        /// <summary>
        /// Compares the first characters ignoring marks:
        ///  Case: For Vietnamese, phương == phuong.
        /// </summary>
        /// <param name="source">Dictionary items</param>
        /// <param name="filter">The filter.</param>
        /// <param name="lengthToCompare">The number of characters to compare.</param>
        static bool StartsWithLength(string source, string filter, int lengthToCompare)
        {
            var alen = source.Length;
            var blen = filter.Length;
            if (alen >= lengthToCompare && blen >= lengthToCompare)
            {
                for (int i = 0; i < lengthToCompare; i++)
                {
                    if (!CharEquals(source[i], filter[i]))
                        return false;
                }
                return true;
            }
            return false;
        }
        /// <summary>
        /// StartWith if a.StartWith(b) prefix-compare.
        /// </summary>
        static bool StartsWithIgnoreMarks(string source, string expectation)
        {
            if (source.Length >= expectation.Length)
            {
                var len = expectation.Length - 1;
                for (int i = 0; i <= len; i++)
                {
                    if (!CharEquals(source[i], expectation[i]))
                        return false;
                }
                return true;
            }
            return false;
        }
        /// <summary>
        /// EndWith if a.EndWith(b) suffix-compare.
        /// </summary>
        /// <param name="source">a.</param>
        /// <param name="expectation">b.</param>
        static bool EndsWithIgnoreMarks(string source, string expectation)
        {
            if (source.Length >= expectation.Length)
            {
                var tailStart = source.Length - expectation.Length;
                for (int i = 0; i < expectation.Length; i++)
                {
                    if (!CharEquals(source[tailStart + i], expectation[i]))
                        return false;
                }
                return true;
            }
            return false;
        }
        /// <summary>
        /// Gets the last word.
        /// </summary>
        /// <param name="source">The source.</param>
        /// <returns></returns>
        static string LastWord(string source)
        {
            // With no space the whole string comes back, since LastIndexOf gives -1.
            return source.Substring(source.LastIndexOf(' ') + 1);
        }
        /// <summary>
        /// Skips the first word.
        /// </summary>
        static string SkipFirstWord(string source)
        {
            return source.Substring(source.IndexOf(' ') + 1);
        }
        /// <summary>
        /// Determines whether the first word equals the expectation ignoring marks.
        /// </summary>
        static bool FirstWordEquals(string source, string expectation)
        {
            var firstSpace = source.IndexOf(' ');
            // A source with no space gives -1 here, so single-word items never match.
            if (firstSpace == expectation.Length)
            {
                return StartsWithLength(source, expectation, firstSpace);
            }
            return false;
        }
        /// <summary>
        /// Determines whether the text after the first word equals the expectation ignoring marks.
        /// </summary>
        static bool AfterFirstWordEquals(string source, string expectation)
        {
            var restStart = source.IndexOf(' ') + 1;
            if (source.Length - restStart == expectation.Length)
            {
                for (int i = 0; i < expectation.Length; i++)
                {
                    if (!CharEquals(source[i + restStart], expectation[i]))
                        return false;
                }
                return true;
            }
            return false;
        }
        /// <summary>
        /// Determines whether the text after the first word starts with the filter ignoring marks.
        /// </summary>
        static bool AfterFirstWordStartsWith(string source, string filter)
        {
            // With no space restStart is 0, so the whole source is compared.
            var restStart = source.IndexOf(' ') + 1;
            if (source.Length - restStart >= filter.Length)
            {
                for (int i = 0; i < filter.Length; i++)
                {
                    if (!CharEquals(source[i + restStart], filter[i]))
                        return false;
                }
                return true;
            }
            return false;
        }
        /// <summary>
        /// Gets the index of the last word holding a marked character, -1 if none.
        /// </summary>
        static int LastMarkedWordIndex(string filter)
        {
            var lastMarked = -1;
            int wordIndex = 0;
            foreach (char c in filter)
            {
                // Counts words by spaces, so doubled spaces count as extra words.
                if (c == ' ') { wordIndex += 1; continue; }
                if (VietnameseChars.IsMarked(c))
                    lastMarked = wordIndex;
            }
            return lastMarked;
        }
        /// <summary>
        /// Gets the leading part of the source up to the space found by index.
        /// </summary>
        /// <param name="source">The source.</param>
        /// <param name="index">The index.</param>
        static string TakeWords(string source, int index)
        {
            return source.Substring(0, source.IndexOfOccurrence(' ', index));
        }
        #endregion
    }
}
