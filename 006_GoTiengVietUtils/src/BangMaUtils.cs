/*
 * Converts Vietnamese text between Unicode and legacy code tables for strings, files and HTML
 * clipboard data, and can change case or strip marks on the way. Conversion settings are
 * properties that raise PropertyChanged, and every table is fetched by name from CodeMapStorage.
 * Decoding from a legacy table uses the inverted map from BangMa with the longest-match Convert,
 * and encoding into one uses the per-character Convert. DetectCodeMap picks the table whose
 * decoded text best matches words in WordList, and ConvertFile can use it to set the source table
 * before converting.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using MineLor;
using System.IO;
using System.Text.RegularExpressions;
using System.ComponentModel;
using GoTiengViet.Core;
using A;

namespace GoTiengViet.Utils
{
    public class BangMaUtils : INotifyPropertyChanged
    {
        /// <summary>
        /// Case flags; the ToLower and ToUpper setters keep at most one of them true, and Convert
        /// checks ToLower first.
        /// </summary>
        bool toLower, toUpper;
        BangMaMutable bangMaStorage;
        string nguonBangMa, kieuBangMa;
        bool tuDongNhanBangMa;
        double mucDoChinhXac;
        bool xoaDau;

        /// <summary>
        /// The Windows ANSI code page that legacy tables' 8-bit text is read and written in.
        /// </summary>
        static readonly Encoding Ansi = Encoding.GetEncoding(1252);

        public event PropertyChangedEventHandler PropertyChanged;
        public BangMaUtils()
        {
            // Both ends start as Unicode, so Convert returns its input unchanged until a table or
            // a transform is chosen; PreciseRatio is the share of matched words that DetectCodeMap
            // accepts.
            PreciseRatio = 0.7;
            SoureCodeMap = BangMa.Unicode;
            DestinationCodeMap = BangMa.Unicode;
        }

        /// <summary>
        /// Must be assigned before any conversion that needs a table, since the constructor leaves
        /// it null.
        /// </summary>
        public BangMaMutable CodeMapStorage
        {
            get { return bangMaStorage; }
            set
            {
                if (!Object.Equals(bangMaStorage, value))
                {
                    bangMaStorage = value;
                    NotifyPropertyChanged("CodeMapStorage");
                }
            }
        }
        [SettingMember]
        public string SoureCodeMap
        {
            get { return nguonBangMa; }
            set
            {
                if (!Object.Equals(nguonBangMa, value))
                {
                    nguonBangMa = value;
                    NotifyPropertyChanged("SoureCodeMap");
                }
            }
        }

        [SettingMember]
        public string DestinationCodeMap
        {
            get { return kieuBangMa; }
            set
            {
                if (!Object.Equals(kieuBangMa, value))
                {
                    kieuBangMa = value;
                    NotifyPropertyChanged("DestinationCodeMap");
                }
            }
        }

        [SettingMember]
        public bool AutoDectectSoureCodeMap
        {
            get { return tuDongNhanBangMa; }
            set
            {
                if (!Object.Equals(tuDongNhanBangMa, value))
                {
                    tuDongNhanBangMa = value;
                    NotifyPropertyChanged("AutoDectectSoureCodeMap");
                }
            }
        }

        [SettingMember]
        public double PreciseRatio
        {
            get { return mucDoChinhXac; }
            set
            {
                if (!Object.Equals(mucDoChinhXac, value))
                {
                    mucDoChinhXac = value;
                    NotifyPropertyChanged("PreciseRatio");
                }
            }
        }
        [SettingMember]
        public bool ToLower
        {
            get { return toLower; }
            set
            {
                if (!Object.Equals(toLower, value))
                {
                    toLower = value;
                    RaisePropertyChanged("ToLower");
                    // Turning one case flag on clears the other through its setter, which raises
                    // that property's own notifications; turning a flag off leaves the other
                    // unchanged.
                    if (toLower) ToUpper = false;
                    NotifyPropertyChanged("ToLower");
                }
            }
        }

        [SettingMember]
        public bool ToUpper
        {
            get { return toUpper; }
            set
            {
                if (!Object.Equals(toUpper, value))
                {
                    toUpper = value;
                    RaisePropertyChanged("ToUpper");
                    if (toUpper) ToLower = false;
                    NotifyPropertyChanged("ToUpper");
                }
            }
        }

        [SettingMember]
        public bool RemoveSigns
        {
            get { return xoaDau; }
            set
            {
                if (!Object.Equals(xoaDau, value))
                {
                    xoaDau = value;
                    NotifyPropertyChanged("RemoveSigns");
                }
            }
        }
        void RaisePropertyChanged(String info)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(info));
            }
        }
        public void ConvertFile(string sourceFile, string destFile)
        {
            if (!File.Exists(sourceFile))
                throw new FileNotFoundException(String.Format("Tập tin {0} không tồn tại", sourceFile));

            // Text that is not UTF-8 is 8-bit text of a legacy table, one byte a character.
            string data;
            try
            {
                // The strict UTF8Encoding throws on invalid bytes instead of substituting them,
                // which is what sends non-UTF-8 files to the code page fallback.
                data = File.ReadAllText(sourceFile, new UTF8Encoding(false, true));
            }
            catch (DecoderFallbackException)
            {
                data = File.ReadAllText(sourceFile, Ansi);
            }
            // Detection runs first so that Convert decodes with the detected table; assigning
            // SoureCodeMap here also raises its change notification.
            if (AutoDectectSoureCodeMap) SoureCodeMap = DetectCodeMap(data);
            data = Convert(data);
            // Only the string overload is null-checked here; Unicode tables are written as UTF-8,
            // the legacy ones in their 8-bit code page.
            if (data != null)
                File.WriteAllText(destFile, data, CodeMapStorage.IsUnicode(DestinationCodeMap) ? Encoding.UTF8 : Ansi);
        }

        public string Convert(string text)
        {
            // With no case or mark transform, the text goes from one table to the other directly.
            // With one, it is decoded to Unicode, transformed, then encoded, so the transforms
            // work on Unicode characters rather than on encoded sequences.
            bool haveToDo = ToLower || ToUpper || RemoveSigns;
            if (!haveToDo)
            {
                if (SoureCodeMap == DestinationCodeMap)
                    return text;
                else if (SoureCodeMap == BangMa.Unicode)
                    return Convert(text, CodeMapStorage.GetBangMa(DestinationCodeMap));
                else if (DestinationCodeMap == BangMa.Unicode)
                    return Convert(text, BangMa.GetDecodingMap(CodeMapStorage.GetBangMa(SoureCodeMap)));
                else return Convert(text, BangMa.GetDecodingMap(CodeMapStorage.GetBangMa(SoureCodeMap), CodeMapStorage.GetBangMa(DestinationCodeMap)));
            }
            
            if (SoureCodeMap != BangMa.Unicode)
                text = Convert(text, BangMa.GetDecodingMap(CodeMapStorage.GetBangMa(SoureCodeMap)));

            if (ToLower)
                text = text.ToLower();
            else if (ToUpper)
                text = text.ToUpper();
            if (RemoveSigns)
                text = VietnameseChars.StripMarks(text);
            if (DestinationCodeMap != BangMa.Unicode)
                text = Convert(text, CodeMapStorage.GetBangMa(DestinationCodeMap));

            return text;
        }

        public string ConvertClipboardData(string clipboardData)
        {
            // These are the header fields of the HTML clipboard format; any field absent from the
            // header keeps "0".
            string[] keys = { "Version", "StartHTML", "EndHTML", "StartFragment", "EndFragment", "StartSelection", "EndSelection", "SourceURL" };
            var headerFields = new Dictionary<string, string>();
            foreach (string key in keys)
                headerFields.Add(key, "0");

            StringReader sr = new StringReader(clipboardData);
            // Reads up to keys.Length + 1 lines and stops at the first line without a colon, which
            // ends the header, or at the end of the text.
            for (int i = 0; i <= keys.Length; i++)
            {
                String line = sr.ReadLine();
                if (line == null) break;
                int idx = line.IndexOf(":");
                if (idx < 0) break;
                string key = line.Substring(0, idx);
                if (headerFields.ContainsKey(key))
                    headerFields[key] = line.Substring(idx + 1);
            }
            sr.Close();

            // A missing offset field parses as 0, and a value that is not an integer makes
            // int.Parse throw FormatException.
            int startHTML = int.Parse(headerFields["StartHTML"]);
            int endHTML = int.Parse(headerFields["EndHTML"]);
            int startFragment = int.Parse(headerFields["StartFragment"]);
            int endFragment = int.Parse(headerFields["EndFragment"]);
            // The offsets count bytes of the UTF-8 HTML, which the string holds as text.
            byte[] data = Encoding.UTF8.GetBytes(clipboardData);
            // Only the fragment is converted; the HTML around the fragment is copied as it was.
            string mainText = Convert(Encoding.UTF8.GetString(data, startFragment, endFragment - startFragment));
            // delta is how many bytes the fragment grew or shrank; for example, a 10-byte fragment
            // that converts to 14 bytes gives 4.
            int delta = Encoding.UTF8.GetByteCount(mainText) - (endFragment - startFragment);
            // The header keeps its lines; an offset past the fragment's start is recounted over the
            // converted text, in the width it had.
            string header = Regex.Replace(Encoding.UTF8.GetString(data, 0, startHTML), @"^((?:Start|End)\w*:)(\d+)", m =>
            {
                int offset = int.Parse(m.Groups[2].Value);
                // Offsets up to StartFragment keep their value. For example, with StartFragment
                // 150, EndFragment 160 and delta 4, EndFragment and EndHTML become 164, and an
                // offset of 155 becomes 150 plus the converted byte length of the 5 bytes before
                // it.
                if (offset > startFragment)
                    offset = offset >= endFragment ? offset + delta :
                        startFragment + Encoding.UTF8.GetByteCount(Convert(Encoding.UTF8.GetString(data, startFragment, offset - startFragment)));
                return m.Groups[1].Value + offset.ToString().PadLeft(m.Groups[2].Length, '0');
            }, RegexOptions.Multiline);
            // The parts are joined in order: the header up to StartHTML, the HTML up to
            // StartFragment, the converted fragment, then the HTML from EndFragment to EndHTML.
            return header + Encoding.UTF8.GetString(data, startHTML, startFragment - startHTML) + mainText +
                Encoding.UTF8.GetString(data, endFragment, endHTML - endFragment);
        }
        
        /// <summary>
        /// Encodes one character at a time: a char with an entry becomes its text and any other
        /// char is copied. For example, with 'a' mapped to "xy", "ab" becomes "xyb".
        /// </summary>
        public static string Convert(IEnumerable<char> text, IDictionary<char, string> codeMap)
        {
            var outputStr = new StringBuilder();
            foreach (char c in text)
            {
                string s;
                if (codeMap.TryGetValue(c, out s))
                    outputStr.Append(s);
                else
                    outputStr.Append(c);
            }
            return outputStr.ToString();
        }

        /// <summary>
        /// Decodes by longest match: at each position, keys are tried from the longest length that
        /// fits down to the shortest, and one char is copied when none matches. For example, with
        /// keys "a" and "a1" on "a1b", "a1" matches at 0 before "a" is tried, then "b" is copied.
        /// </summary>
        static string Convert(string text, IDictionary<string, string> codeMap)
        {
            int maxKeyLength = 0;
            // An empty map leaves minKeyLength at Int32.MaxValue, so maxCharIdx is negative, the
            // loop is skipped and the tail copy returns the whole text.
            int minKeyLength = Int32.MaxValue;
            foreach (string s in codeMap.Keys)
            {
                if (maxKeyLength < s.Length) maxKeyLength = s.Length;
                if (minKeyLength > s.Length) minKeyLength = s.Length;
            }
            var outputStr = new StringBuilder();
            // Beyond maxCharIdx even the shortest key no longer fits, so the loop stops and the
            // rest is copied after it.
            int maxCharIdx = text.Length - minKeyLength;

            int curCharIdx = 0;
            while (curCharIdx <= maxCharIdx)
            {
                bool found = false;
                // Starting at the remaining length when it is shorter than the longest key keeps
                // Substring inside the text.
                for (int keyLength = Math.Min(maxKeyLength, text.Length - curCharIdx); keyLength >= minKeyLength; keyLength--)
                {
                    string key = text.Substring(curCharIdx, keyLength);
                    string mappedText;
                    if (codeMap.TryGetValue(key, out mappedText))
                    {
                        outputStr.Append(mappedText);
                        curCharIdx += keyLength;
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    outputStr.Append(text[curCharIdx]);
                    curCharIdx++;
                }
            }
            if (curCharIdx < text.Length)
                outputStr.Append(text.Substring(curCharIdx));
            return outputStr.ToString();
        }

        public string DetectCodeMap(string text)
        {
            // Text that already scores at least PreciseRatio as it stands is taken as Unicode
            // without trying any table.
            double ratio = GetPrecise(text);
            if (ratio >= PreciseRatio) return BangMa.Unicode;

            string bestCodeMap = BangMa.Unicode;
            // Tables are tried in sorted-name order by decoding the text with each one. The first
            // to reach PreciseRatio wins at once; otherwise the highest scorer above the undecoded
            // score wins, and Unicode is kept if none beats it. For example, with PreciseRatio 0.7
            // and an undecoded score of 0.2, tables scoring 0.4 then 0.5 give the second; a tie
            // keeps the earlier one.
            foreach (string codeMap in CodeMapStorage.GetCodeMapList())
            {
                if (codeMap == BangMa.Unicode) continue;
                var codeTable = CodeMapStorage.GetBangMa(codeMap);
                var decodingMap = BangMa.GetDecodingMap(codeTable);
                string convertedText = Convert(text, decodingMap);
                double tableRatio = GetPrecise(convertedText);
                if (tableRatio >= PreciseRatio)
                {
                    bestCodeMap = codeMap;
                    break;
                }
                if (tableRatio > ratio)
                {
                    ratio = tableRatio;
                    bestCodeMap = codeMap;
                }
            }
            return bestCodeMap;
        }

        /// <summary>
        /// Scores text as the share of its letter runs whose lowercase form WordList contains; for
        /// example, three words with two listed give 2/3, and text without letters scores 0. Any
        /// non-letter, such as a digit or an apostrophe, ends a word.
        /// </summary>
        static double GetPrecise(string text)
        {
            int foundCount = 0;
            int wordCount = 0;
            int curPos = 0;
            while (curPos < text.Length)
            {
                if (Char.IsLetter(text[curPos]))
                {
                    int endPos = curPos + 1;
                    while (endPos < text.Length && Char.IsLetter(text[endPos])) endPos++;
                    wordCount++;
                    string word = text.Substring(curPos, endPos - curPos).ToLower();
                    if (WordList.Contains(word))
                        foundCount++;
                    curPos = endPos;
                }
                else
                    curPos++;
            }
            return wordCount == 0 ? 0 : (double)foundCount / wordCount;
        }

        /// <summary>
        /// The handler is copied to a local first, so a subscriber that leaves on another thread
        /// between the null check and the call cannot make the call hit null.
        /// </summary>
        public virtual void NotifyPropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
