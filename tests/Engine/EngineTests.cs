/*
 * Checks engine pieces in isolation: applying a tone, syllable rules with custom words, reloading
 * the word dictionary, and suggestion search matching a toned word from an untoned filter.
 */
using A;
using GoTiengViet.Utils;
using Xunit;

namespace Tests.Engine
{
	public class EngineTests
	{
		[Fact]
		public void ApplyToneWithNoToneKeepsTheVowel()
		{
			Assert.Equal('a', VietnameseChars.ApplyTone('a', Tone.None));
			Assert.Equal('e', VietnameseChars.ApplyTone('e', Tone.None));
		}

		[Fact]
		public void SyllableRulesRejectAnUnknownInitialAndKeepCustomWordsSharingAVowel()
		{
			SyllableRules rules = DictionaryFile.Read();
			Assert.False(rules.CanCombineInitialStrippedVowel("bl", "a"));
			// Custom words are separated by spaces; eoc and eong share the vowel eo, and both
			// finals must be accepted.
			rules.SetCustomWords("eoc eong");
			Assert.True(rules.CanCombineVowelFinal("eo", "c") && rules.CanCombineVowelFinal("eo", "ng"));
		}

		[Fact]
		public void WordDictionaryLoadedAgainFindsItsNewWords()
		{
			WordDictionary dictionary = new WordDictionary();
			dictionary.Load(new[] { "ba con" });
			Assert.True(dictionary.Contains("ba con"));
			dictionary.Load(new[] { "an bình" });
			Assert.True(dictionary.Contains("an bình"));
		}

		[Fact]
		public void SearchFindsAOneWordItemAsLongAsTheFilter()
		{
			WordDictionary dictionary = new WordDictionary();
			dictionary.Load(new[] { "xính" });
			SuggestionSearch search = new SuggestionSearch();
			search.SetDictionary(dictionary);
			search.Filters = new[] { "xinh" };
			search.Search();
			// The single loaded item, at index 0, is found: xính matches the filter xinh although
			// it carries a tone mark.
			Assert.Equal(new[] { 0 }, search.Results);
		}
	}
}
