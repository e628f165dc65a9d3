/*
 * Wraps a HotKey value so each modifier can be read and set as a bool, while the key itself
 * changes through SetKey or FromText. Every modifier setter builds a fresh HotKey from the old
 * modifier mask and key, then raises PropertyChanged with the flag's name. The text form
 * round-trips through HotKey.GetData and HotKey.Parse.
 */
using MineLor;
using MineLor.Interop.Enums;
using System;
using System.ComponentModel;
using VietnameseInput;

namespace GoTiengViet.Win32 {
    public sealed class HotKeyItem : IEquatable<IHotKeyItem>, IHotKeyItem, ITextConvertible, INotifyPropertyChanged {
        public HotKeyItem(HotKey value) {
            HotKey = value;
        }
        private HotKey _hotkey;
        public HotKey HotKey {
            get {
                return _hotkey;
            }
            set {
                _hotkey = value;
            }
        }
        public bool HasControl {
            get {
                return HasModifier(MOD.MOD_CONTROL);
            }
            set {
                SetModifier(value, MOD.MOD_CONTROL, "HasControl");
            }
        }
        public bool HasShift {
            get {
                return HasModifier(MOD.MOD_SHIFT);
            }
            set {
                SetModifier(value, MOD.MOD_SHIFT, "HasShift");
            }
        }
        public bool HasAlt {
            get {
                return HasModifier(MOD.MOD_ALT);
            }
            set {
                SetModifier(value, MOD.MOD_ALT, "HasAlt");
            }
        }
        public bool HasWin {
            get {
                return HasModifier(MOD.MOD_WIN);
            }
            set {
                SetModifier(value, MOD.MOD_WIN, "HasWin");
            }
        }
        /// <summary>
        /// Matches only another HotKeyItem with an equal HotKey; any other IHotKeyItem type
        /// compares false even when it holds the same keys.
        /// </summary>
        public bool Equals(IHotKeyItem other) {
            if (other.GetType() == typeof(HotKeyItem)) {
                return HotKey.Equals(((HotKeyItem)other).HotKey);
            }
            return false;
        }
        public event PropertyChangedEventHandler PropertyChanged;
        protected void RaisePropertyChanged(string propertyName) {
            if (PropertyChanged != null) {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        /// <summary>
        /// True only when every bit of modifier is set, so a combined mask asks for all of its modifiers.
        /// </summary>
        private bool HasModifier(MOD modifier) {
            return (HotKey.Modifier & modifier) == modifier;
        }
        /// <summary>
        /// Sets or clears just the given bits. For example, with Control set, HasShift = true gives
        /// Control|Shift, and clearing Shift afterwards leaves Control.
        /// </summary>
        private void SetModifier(bool exists, MOD mod, string propertyName) {
            if (exists) {
                HotKey = new HotKey(HotKey.Modifier | mod, HotKey.Key);
            } else {
                HotKey = new HotKey(HotKey.Modifier & ~mod, HotKey.Key);
            }
            RaisePropertyChanged(propertyName);
        }
        /// <summary>
        /// Keeps the modifiers and replaces only the key; unlike the modifier setters, it raises no
        /// PropertyChanged.
        /// </summary>
        public void SetKey(VK key) {
            HotKey = new HotKey(HotKey.Modifier, key);
        }
        public string ToText() {
            return HotKey.GetData();
        }
        /// <summary>
        /// Replaces the whole value, modifiers included, with whatever HotKey.Parse returns for
        /// data.
        /// </summary>
        public void FromText(string data) {
            HotKey = HotKey.Parse(data);
        }
        public override string ToString() {
            return HotKey.ToString();
        }
        public string DisplayString {
            get {
                return ToString();
            }
        }
    }
}
