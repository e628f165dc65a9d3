/*
 * Parses one sample text under different IniFile.LoadOptions and checks the resulting Node tree.
 * It covers root settings before any section, sections, dotted child sections, comments, blank and
 * bare lines, and how key case is matched.
 */
using System;
using MineLor;
using Xunit;

namespace Tests.MineLor
{
	public class IniFileTests
	{
		private const string Text = "top=1\r\n; note\r\n\r\n[Keys]\r\na=1\r\nB = two \r\n[Keys.Sub]\r\nc=3\r\n[Other]\r\nx=y";

		[Fact]
		public void ParseReadsRootSettingsSectionsAndDottedChildren()
		{
			Node root = new IniFile(IniFile.LoadOptions.SectionDot).Parse(Text);

			Assert.Equal("1", root.GetValue("top"));
			Assert.Equal(new[] { "Keys", "Other" }, root.NodeNames());
			// Lookup ignores case by default, so A finds a.
			Assert.Equal("1", root.GetNode("Keys").GetValue("A"));
			Assert.Equal("3", root.GetNode("Keys", "Sub").GetValue("c"));
			// FullPath starts with null for the root.
			Assert.Equal(new[] { null, "Keys", "Sub" }, root.GetNode("Keys", "Sub").FullPath);
			Assert.Equal("y", root.GetNode("Other").GetValue("x"));
		}

		[Fact]
		public void OptionsChangeWhatIsRead()
		{
			Node plain = new IniFile(IniFile.LoadOptions.None).Parse(Text);
			// Without SectionDot, the dotted name is one top-level section.
			Assert.NotNull(plain.GetNode("Keys.Sub"));
			Assert.Contains(plain.Settings, s => s.IsComment && s.Name == " note");
			// A blank line is kept as a setting with an empty name and a null value; names and
			// values are not trimmed.
			Assert.Contains(plain.Settings, s => s.Name == "" && s.Value == null);
			Assert.Equal(" two ", plain.GetNode("Keys").GetValue("B "));

			Node skipped = new IniFile(IniFile.LoadOptions.SkipComments | IniFile.LoadOptions.SkipBlankLines).Parse(Text);
			// Only top=1 remains at the root.
			Assert.Single(skipped.Settings);
		}

		[Fact]
		public void BareLinesAndCase()
		{
			string text = "[S]\r\na=v\r\nbare\r\nbare";
			// Lines without = are kept, repeats included.
			Assert.Equal(2, new IniFile(IniFile.LoadOptions.None).Parse(text).GetNode("S").Settings.FindAll(s => s.Name == "bare").Count);
			Assert.False(new IniFile(IniFile.LoadOptions.SkipBareLines).Parse(text).GetNode("S").HasSetting("bare"));

			string cased = "[S]\r\ná=1\r\nÁ=2";
			Node sensitive = new IniFile(IniFile.LoadOptions.CaseSensitive).Parse(cased).GetNode("S");
			Assert.Equal("2", sensitive.GetValue("Á"));
			// Without CaseSensitive, á and Á collide and parsing throws.
			Assert.Throws<ArgumentException>(() => new IniFile(IniFile.LoadOptions.None).Parse(cased));
		}

		[Fact]
		public void RepeatedCommentAndBlankLinesLoad()
		{
			Node node = new IniFile(IniFile.LoadOptions.None).Parse("[S]\r\n;same\r\n;same\r\n\r\n\r\n  \r\n  \r\nk=v").GetNode("S");
			// Repeated identical comments and blank lines load without error, unlike case-folded
			// duplicate keys.
			Assert.Equal("v", node.GetValue("k"));
		}
	}
}
