/*
 * Persists used keywords; Load fills the caller's dictionary instead of returning a new one.
 */
using System;
using System.Collections.Generic;

namespace VietnameseInput
{
    public interface IUsedKeywordsStore
    {
        void Save(Dictionary<String, List<int>> usedKeywords);
        void Load(Dictionary<String, List<int>> usedKeywords);
    }
}
