using System;
using A;
using GoTiengViet.Core;
using Xunit;

namespace Tests.Engine
{
	public class EngineRulesTests
	{
		[Fact]
		public void VietnameseCharsAppliesAndRemovesTonesAndMarks()
		{
			Assert.Equal('ế', VietnameseChars.ApplyTone('ê', Tone.Sac));
			Assert.Equal('Ậ', VietnameseChars.ApplyTone('Â', Tone.Nang));
			Assert.Equal('\0', VietnameseChars.ApplyTone('b', Tone.Hoi));
			Assert.Equal(Tone.Nga, VietnameseChars.GetTone('Ữ'));
			Assert.Equal(Tone.None, VietnameseChars.GetTone('ư'));
			Assert.Equal('ư', VietnameseChars.RemoveTone('ự'));
			Assert.Equal('O', VietnameseChars.RemoveModifier('Ơ'));
			Assert.Equal('ó', VietnameseChars.RemoveModifierKeepTone('ố'));
			Assert.Equal("Tieng Viet dang", VietnameseChars.StripMarks("Tiếng Việt đang"));
			Assert.Equal(2, VietnameseChars.LastTonedIndex("việt"));
			Assert.Equal("Tiếng", VietnameseChars.MatchCase("Tieng", "tiếng"));
			Assert.True(VietnameseChars.IsStopFinal("ch"));
			Assert.True(VietnameseChars.RequiresFinal("ươ"));
		}

		[Fact]
		public void KeyFunctionValueParsesAndPrints()
		{
			KeyFunctionValue tone = new KeyFunctionValue(BasicKeyFunction.DauNang);
			Assert.Equal(BasicKeyFunction.DauNang, tone.GetValue());
			Assert.Equal("Dấu nặng", tone.ToString());
			Assert.Equal("Chữ ƯƠ", new KeyFunctionValue(BasicKeyFunction._ƯƠ).ToString());

			KeyFunctionValue text = new KeyFunctionValue("ươ");
			Assert.True(text.UseStringValue);
			Assert.Equal("ươ", text.GetValue());
			Assert.Equal("ươ", text.ToString());
			Assert.Throws<ArgumentException>(() => new KeyFunctionValue(""));
		}

		[Fact]
		public void ReplaceRuleNeedsBothSides()
		{
			ReplaceRule rule = new ReplaceRule("vn", "Việt Nam");
			Assert.True(rule.IsValid());
			ReplaceRule copy = rule.Clone();
			copy.By = "";
			Assert.False(copy.IsValid());
			Assert.Equal("Việt Nam", rule.By);
			Assert.False(new ReplaceRule(null, "x").IsValid());
		}

		[Fact]
		public void WordDictionaryFindsRangesByFirstLetter()
		{
			WordDictionary dictionary = new WordDictionary();
			dictionary.Load(new[] { "an toàn", "ăn uống", "bình an", "bình yên", "đất nước", "đường" });

			int first, last;
			Assert.True(dictionary.TryGetRange('ă', out first, out last));
			Assert.Equal(0, first);
			Assert.Equal(1, last);
			Assert.True(dictionary.TryGetRange('đ', out first, out last));
			Assert.Equal(4, first);
			Assert.Equal(5, last);
			Assert.False(dictionary.TryGetRange('c', out first, out last));
			Assert.True(dictionary.Contains("Bình Yên"));
			Assert.False(dictionary.Contains("bình minh"));
		}

		[Fact]
		public void ShippedWordListHoldsTonedSyllables()
		{
			Assert.True(WordList.Contains("tiếng"));
			Assert.True(WordList.Contains("việt"));
			Assert.True(WordList.Contains("hoà"));
			Assert.True(WordList.Contains("hòa"));
			Assert.False(WordList.Contains("windows"));
			Assert.False(WordList.Contains("tiềt"));
		}
	}
}
