/*
 * Exercises BangMaUtils over the built-in code tables: converting strings between tables and back,
 * and detecting which table a text uses. It also covers converting files, converting clipboard
 * HTML while keeping its byte offsets right, and merging custom tables read from a file. Converter
 * builds a converter on the built-in storage for a given source and destination table.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using A;
using GoTiengViet.Utils;
using Xunit;

namespace Tests.Utils
{
	public class CodeTableTests
	{
		const string Tcvn3 = "TCVN3 (ABC)";
		/// <summary>
		/// Single-byte files written in a legacy table are compared against this code page.
		/// </summary>
		static readonly Encoding Ansi = Encoding.GetEncoding(1252);

		static BangMaUtils Converter(string source, string destination)
		{
			return new BangMaUtils { CodeMapStorage = BangMa.GetBangMaStorage(null), SoureCodeMap = source, DestinationCodeMap = destination };
		}

		[Fact]
		public void ConvertsBetweenTables()
		{
			string tcvn3 = Converter(BangMa.Unicode, Tcvn3).Convert("Tiếng Việt");
			Assert.Equal("Ti\u00d5ng Vi\u00d6t", tcvn3);
			Assert.Equal("Tiếng Việt", Converter(Tcvn3, BangMa.Unicode).Convert(tcvn3));
			Assert.Equal("Tie^'ng Vie^.t", Converter(BangMa.Unicode, "VIQR").Convert("Tiếng Việt"));
			Assert.Equal("Tiếng Việt", Converter("VIQR", BangMa.Unicode).Convert("Tie^'ng Vie^.t"));
			// Compared in decomposed form, so precomposed and combining marks count as equal.
			Assert.Equal("Tiếng Việt".Normalize(NormalizationForm.FormD), Converter("VNI Windows", "Unicode tổ hợp").Convert(Converter(BangMa.Unicode, "VNI Windows").Convert("Tiếng Việt")).Normalize(NormalizationForm.FormD));

			BangMaUtils options = Converter(BangMa.Unicode, BangMa.Unicode);
			options.RemoveSigns = true;
			// With RemoveSigns, a same-table conversion strips the Vietnamese marks.
			Assert.Equal("Tieng Viet", options.Convert("Tiếng Việt"));
		}

		[Fact]
		public void DetectsTheSourceTable()
		{
			BangMaUtils converter = Converter(BangMa.Unicode, BangMa.Unicode);
			Assert.Equal(BangMa.Unicode, converter.DetectCodeMap("Tiếng Việt rất đẹp"));
			Assert.Equal("VIQR", converter.DetectCodeMap("Tie^'ng Vie^.t ra^'t dde.p"));
			Assert.Equal(Tcvn3, converter.DetectCodeMap(Converter(BangMa.Unicode, Tcvn3).Convert("Tiếng Việt rất đẹp")));
			converter.PreciseRatio = 1.1;
			// Even with PreciseRatio at 1.1 and an English word mixed in, VIQR is still detected.
			Assert.Equal("VIQR", converter.DetectCodeMap("Tie^'ng Vie^.t ra^'t dde.p windows"));
		}

		[Fact]
		public void ConvertsFilesInTheirCodePage()
		{
			string source = Path.GetTempFileName(), destination = Path.GetTempFileName();
			try
			{
				File.WriteAllText(source, "Tiếng Việt rất đẹp", Encoding.UTF8);
				BangMaUtils toTcvn3 = Converter(BangMa.Unicode, Tcvn3);
				toTcvn3.ConvertFile(source, destination);
				byte[] bytes = File.ReadAllBytes(destination);
				// The file is written as code page 1252 bytes of the converted string, not as
				// UTF-8.
				Assert.Equal(Ansi.GetBytes(toTcvn3.Convert("Tiếng Việt rất đẹp")), bytes);
				Assert.Contains((byte)0xD5, bytes);

				BangMaUtils back = Converter(BangMa.Unicode, BangMa.Unicode);
				back.AutoDectectSoureCodeMap = true;
				back.ConvertFile(destination, source);
				// Auto-detection stores the detected table in SoureCodeMap.
				Assert.Equal(Tcvn3, back.SoureCodeMap);
				Assert.Equal("Tiếng Việt rất đẹp", File.ReadAllText(source));

				FileNotFoundException error = Assert.Throws<FileNotFoundException>(() => back.ConvertFile(source + ".none", destination));
				Assert.StartsWith("Tập tin ", error.Message);
			}
			finally
			{
				File.Delete(source);
				File.Delete(destination);
			}
		}

		[Theory]
		[InlineData(Tcvn3, "SourceURL:about:blank\r\n")]
		[InlineData("VNI Windows", "StartSelection:{2:D8}\r\nEndSelection:{3:D8}\r\n")]
		public void ConvertsClipboardHtmlAndItsOffsets(string table, string headerEnd)
		{
			// Windows CF_HTML header; D8 keeps each offset eight digits wide, so the header length
			// does not depend on the values.
			string header = "Version:0.9\r\nStartHTML:{0:D8}\r\nEndHTML:{1:D8}\r\nStartFragment:{2:D8}\r\nEndFragment:{3:D8}\r\n" + headerEnd;
			byte[] html = Encoding.UTF8.GetBytes("<html><body>Đẹp <!--StartFragment-->Tiếng Việt<!--EndFragment--></body></html>");
			// Byte length equals character length because the header is ASCII.
			int start = string.Format(header, 0, 0, 0, 0).Length;
			// 39 is the UTF-8 length of the text before the fragment: 12 for the html and body
			// tags, 7 for Đẹp and a space, and 20 for the start marker. Likewise, 32 is 18 + 7 + 7
			// for the end marker and the closing tags.
			string clipboard = string.Format(header, start, start + html.Length, start + 39, start + html.Length - 32) + Encoding.UTF8.GetString(html);

			string converted = Converter(BangMa.Unicode, table).ConvertClipboardData(clipboard);
			byte[] bytes = Encoding.UTF8.GetBytes(converted);
			Func<string, int> offset = name => int.Parse(Regex.Match(converted, name + ":(\\d+)").Groups[1].Value);
			// Offsets are rewritten as UTF-8 byte positions in the converted text.
			Assert.Equal(bytes.Length, offset("EndHTML"));
			Assert.StartsWith("<html>", Encoding.UTF8.GetString(bytes, offset("StartHTML"), bytes.Length - offset("StartHTML")));
			Assert.Equal(Converter(BangMa.Unicode, table).Convert("Tiếng Việt"), Encoding.UTF8.GetString(bytes, offset("StartFragment"), offset("EndFragment") - offset("StartFragment")));
			// Converting back restores the original exactly, header included.
			Assert.Equal(clipboard, Converter(table, BangMa.Unicode).ConvertClipboardData(converted));
		}

		[Fact]
		public void CustomTablesFollowTheBuiltInOnes()
		{
			string path = Path.GetTempFileName();
			try
			{
				File.WriteAllText(path, "[Mine]\ná=a1\n[VIQR]\ná=x\n");
				BangMaMutable storage = BangMa.GetBangMaStorage(path);
				Assert.Equal(new[] { "Mine", "VIQR" }, storage.GetCustomCodeMapList());
				Assert.Contains("Mine", storage.GetCodeMapList());
				Assert.Equal("a1", storage.GetBangMa("Mine")['á']);
				// A custom section named like a built-in table does not replace it.
				Assert.Equal("a'", storage.GetBangMa("VIQR")['á']);
				// Only the destination is set here.
				Assert.Equal("ba1n", new BangMaUtils { CodeMapStorage = storage, DestinationCodeMap = "Mine" }.Convert("bán"));
			}
			finally
			{
				File.Delete(path);
			}
		}
	}
}
