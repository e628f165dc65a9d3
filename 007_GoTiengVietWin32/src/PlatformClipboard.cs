/*
 * Replaces the clipboard with converted copies of its Unicode text and HTML, so one Convert call
 * rewrites what the user pastes next. Only these two formats survive, since the new data object
 * holds nothing else.
 */
using MineLor;
using MineLor.Win32;
using System;
using System.Linq;
using System.Windows;
using GoTiengViet.Utils;

namespace GoTiengViet.Win32 {
    /// <summary>
    /// Clipboard wrapper that rewrites the current clipboard text and HTML into the target
    /// encoding, using the conversion settings inherited from BangMaUtils.
    /// </summary>
    public sealed class PlatformClipboard : BangMaUtils {
        private bool _removeRichText = false;
        [SettingMember]
        public bool RemoveRichText {
            get {
                return _removeRichText;
            }
            set {
                _removeRichText = value;
            }
        }
        public void Convert() {
            IDataObject oldData = System.Windows.Clipboard.GetDataObject();
            if (oldData == null) {
                return;
            }
            string[] formats = oldData.GetFormats();
            DataObject newData = new DataObject();
            if (formats.Contains(DataFormats.UnicodeText)) {
                string text = (string)oldData.GetData(DataFormats.UnicodeText);
                // With auto-detection on, the detected map is stored in SoureCodeMap, replacing
                // the configured source before conversion.
                if (AutoDectectSoureCodeMap) {
                    SoureCodeMap = this.DetectCodeMap(text);
                }
                text = Convert(text);
                if (text != null) {
                    newData.SetData(DataFormats.UnicodeText, text);
                }
            }
            // HTML is kept unless RemoveRichText is set and text was produced. For example,
            // HTML-only clipboard content is still converted with RemoveRichText on.
            if (!RemoveRichText || newData.GetFormats().Length == 0) {
                if (formats.Contains(DataFormats.Html)) {
                    string html = (string)oldData.GetData(DataFormats.Html);
                    html = ConvertClipboardData(html);
                    if (html != null) {
                        newData.SetData(DataFormats.Html, html);
                    }
                }
            }
            // If neither format was converted, an empty data object replaces the clipboard.
            System.Windows.Clipboard.SetDataObject(newData);
        }
        public string DetectClipboardCodeMap() {
            return DetectCodeMap(System.Windows.Clipboard.GetText());
        }
    }
}
