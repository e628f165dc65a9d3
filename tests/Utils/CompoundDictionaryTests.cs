/*
 * Checks that DictionaryUtils loads the compound-word dictionary once, shares it among registered
 * users and releases it when the last one leaves. It also checks that the typing chain can use it
 * to correct a misspelled part of a compound.
 */
using System;
using A;
using GoTiengViet.Utils;
using Tests.Input;
using Xunit;

namespace Tests.Utils
{
	public class CompoundDictionaryTests
	{
		[Fact]
		public void LoadsOnceForAllUsers()
		{
			DictionaryUtils loader = new DictionaryUtils();
			object first = new object(), second = new object();
			Assert.True(loader.LoadDictionary());
			string[] words = loader.Dictionary.Words;
			loader.AddUser(first);
			loader.AddUser(second);
			Assert.Throws<ArgumentException>(() => loader.AddUser(first));
			Assert.True(loader.LoadDictionary());
			// Loading again reuses the same word array.
			Assert.Same(words, loader.Dictionary.Words);
			Assert.True(loader.Dictionary.Contains("xinh đẹp"));

			loader.RemoveUser(first);
			Assert.NotNull(loader.Dictionary.Words);
			loader.RemoveUser(second);
			// Removing the last user releases the words.
			Assert.Null(loader.Dictionary.Words);
			Assert.Throws<ArgumentException>(() => loader.RemoveUser(second));
		}

		[Fact]
		public void CorrectsMisspelledCompoundWords()
		{
			Assert.Equal("sinh đẹp ", new TypingChain("Telex").Type("sinh ddepj "));
			TypingChain chain = new TypingChain("Telex");
			chain.Controller.InputProcessor.CorrectMisspelledCompoundWord = true;
			// Corrects the s/x initial and the hỏi/ngã tone to match known compounds.
			Assert.Equal("xinh đẹp suy nghĩ sửa chữa ", chain.Type("sinh ddepj suy nghir suwax chuwax "));
		}
	}
}
