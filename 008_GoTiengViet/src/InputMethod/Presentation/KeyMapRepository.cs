/*
 * Keeps key maps in KieuGo.ini, in the folder that IFolderProvider gives. The file is loaded once,
 * in the constructor, into an editable storage object that every read uses. SaveKeyMaps first
 * updates that in-memory storage and then writes its custom settings tree back to the file,
 * creating the folder if it does not exist.
 */
namespace InputMethod.Presentation
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Security;
    using A;
    using GoTiengViet.Utils;
    using VietnameseInput;

    public sealed class KeyMapRepository : IKeyMapStore
    {
        private readonly IFolderProvider _folderProvider;
        private EditableKeyMappingStorage _keyMapStorage;

        public KeyMapRepository(IFolderProvider folderProvider)
        {
            this._folderProvider = folderProvider;
            // The file is read only here; saves look up the path again, so they follow the
            // provider's folder at save time.
            this._keyMapStorage = GoTiengVietUtils.GetKeyMappingStorage(this.GetStorageFilePath());
        }

        private string GetStorageFilePath()
        {
            return Path.Combine(this._folderProvider.Folder, "KieuGo.ini");
        }

        public string[] GetKeyMapNames()
        {
            return this._keyMapStorage.GetInputMethodList();
        }

        public Dictionary<char, KeyFunctionValue> GetKeyMap(string name)
        {
            return this._keyMapStorage.GetKeyFunction(name);
        }

        public void SaveKeyMaps(Dictionary<string, Dictionary<char, KeyFunctionValue>> keyMaps)
        {
            // The in-memory maps change before the write, so later reads return the new maps even
            // when the file write fails.
            this._keyMapStorage.SetInputMethodList(keyMaps);

            var path = this.GetStorageFilePath();
            var directory = Path.GetDirectoryName(path);
            try
            {
                if (!Directory.Exists(directory))
                {
                    Directory.CreateDirectory(directory);
                }

                // Access and security exceptions from this write are caught and ignored, which
                // leaves the file as it was while the in-memory maps keep the edit.
                GoTiengVietUtils.SaveInputMethods(path, this._keyMapStorage.CustomSettingTree);
            }
            catch (UnauthorizedAccessException)
            {
            }
            catch (SecurityException)
            {
            }
        }

        public IEnumerable<string> GetCustomKeyMapNames()
        {
            return this._keyMapStorage.GetCustomInputMethodList();
        }
    }
}
