/*
 * Adds Win32 path lookup to the shared file base by delegating to WinHelper.GetPath.
 */
using GoTiengViet.Utils;
using GoTiengViet.Platform;
using MineLor;
using MineLor.Win32;

namespace GoTiengViet.Win32 {
    public sealed class PlatformIO : FileBase {
        public string GetPath() {
            return WinHelper.GetPath();
        }
    }
}
