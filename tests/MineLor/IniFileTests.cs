using System;
using System.IO;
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
			Assert.Equal("1", root.GetNode("Keys").GetValue("A"));
			Assert.Equal("3", root.GetNode("Keys", "Sub").GetValue("c"));
			Assert.Equal("y", root.GetNode("Other").GetValue("x"));
		}

		[Fact]
		public void OptionsChangeWhatIsRead()
		{
			Node plain = new IniFile(IniFile.LoadOptions.None).Parse(Text);
			Assert.NotNull(plain.GetNode("Keys.Sub"));
			Assert.Contains(plain.Settings, s => s.IsComment && s.Name == " note");
			Assert.Contains(plain.Settings, s => s.Name == "" && s.Value == null);
			Assert.Equal(" two ", plain.GetNode("Keys").GetValue("B "));

			IniFile.LoadOptions options = IniFile.LoadOptions.SkipComments | IniFile.LoadOptions.SkipBlankLines
				| IniFile.LoadOptions.TrimNames | IniFile.LoadOptions.TrimValues;
			Node trimmed = new IniFile(options).Parse(Text);
			Assert.Single(trimmed.Settings);
			Assert.Equal("two", trimmed.GetNode("Keys").GetValue("B"));
		}

		[Fact]
		public void SplitNamesInlineCommentsBareLinesAndCase()
		{
			string text = "[S]\r\na&b=v ;c\r\nbare\r\nbare";
			Node split = new IniFile(IniFile.LoadOptions.SplitNames | IniFile.LoadOptions.StripInlineComments).Parse(text).GetNode("S");
			Assert.Equal("v ", split.GetValue("a"));
			Assert.Equal("v ", split.GetValue("b"));
			Assert.Equal(2, split.Settings.FindAll(s => s.Name == "bare").Count);
			Assert.False(new IniFile(IniFile.LoadOptions.SkipBareLines).Parse(text).GetNode("S").HasSetting("bare"));

			string cased = "[S]\r\ná=1\r\nÁ=2";
			Node sensitive = new IniFile(IniFile.LoadOptions.CaseSensitive).Parse(cased).GetNode("S");
			Assert.Equal("2", sensitive.GetValue("Á"));
			Assert.Throws<ArgumentException>(() => new IniFile(IniFile.LoadOptions.None).Parse(cased));
		}

		[Fact]
		public void RepeatedCommentAndBlankLinesLoad()
		{
			Node node = new IniFile(IniFile.LoadOptions.None).Parse("[S]\r\n;same\r\n;same\r\n  \r\n  \r\nk=v").GetNode("S");
			Assert.Equal("v", node.GetValue("k"));
		}

		[Fact]
		public void SaveAndLoadRoundTrip()
		{
			IniFile ini = new IniFile(IniFile.LoadOptions.SectionDot | IniFile.LoadOptions.SkipComments);
			Node root = new Node { Name = "round" };
			Node keys = root.GetOrAddNode("Keys");
			keys.SetValue("a", "1");
			keys.GetOrAddNode("Sub").SetValue("c", "3");
			keys.SetValue("a", "changed");
			string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
			try
			{
				ini.Save(root, dir);
				Node loaded = ini.Load(Path.Combine(dir, "round.ini"));
				Assert.Equal("round", loaded.Name);
				Assert.Equal("changed", loaded.GetNode("Keys").GetValue("a"));
				Assert.Equal("3", loaded.GetNode("Keys", "Sub").GetValue("c"));
				Assert.Null(ini.Load(Path.Combine(dir, "missing.ini")));
				Assert.Null(ini.Load(null));
			}
			finally
			{
				Directory.Delete(dir, true);
			}
		}

		[Fact]
		public void SearchesOneSectionByNameOrIndex()
		{
			IniFile ini = new IniFile();
			Assert.Equal("y", ini.ParseNode(Text, "other").GetValue("x"));
			Assert.Equal("Other", ini.ParseNode(Text, 2).Name);
			Assert.Null(ini.ParseNode(Text, "none"));
			Assert.Equal(new[] { "Keys", "Keys.Sub", "Other" }, ini.ParseUnitNames(Text));
		}
	}
}
