using System;
using System.Collections.Generic;

namespace VietnameseInput
{
    public sealed class UsedKeywordsFileStore : IUsedKeywordsStore
    {
        readonly IFolderProvider _folderProvider;

        public UsedKeywordsFileStore(IFolderProvider folderProvider)
        {
            _folderProvider = folderProvider;
        }

        public void Save(Dictionary<String, List<Int32>> usedKeywords)
        {
            // An empty dictionary writes nothing, so a file left by an earlier save stays as it
            // was instead of being emptied.
            if (usedKeywords.Count == 0) return;

            var filePath = GetFilePath();
            var directory = System.IO.Path.GetDirectoryName(filePath);

            try
            {
                if (!System.IO.Directory.Exists(directory))
                {
                    System.IO.Directory.CreateDirectory(directory);
                }

                // File.Create truncates any existing file; the whole dictionary is rewritten each
                // time. Access and security errors are swallowed below, so a failed save loses
                // only this session's counts.
                using (var fileStream = System.IO.File.Create(filePath))
                {
                    using (var binaryWriter = new System.IO.BinaryWriter(fileStream))
                    {
                        binaryWriter.Write(usedKeywords.Count);
                        foreach (var item in usedKeywords)
                        {
                            binaryWriter.Write(item.Key);
                            binaryWriter.Write(item.Value.Count);
                            foreach (var value in item.Value)
                            {
                                binaryWriter.Write(value);
                            }
                        }
                    }
                }
            }
            catch (UnauthorizedAccessException)
            {
            }
            catch (System.Security.SecurityException)
            {
            }
        }
        public void Load(Dictionary<String, List<Int32>> usedKeywords)
        {
            // The dictionary is cleared first, so a missing file leaves it empty rather than
            // keeping entries from an earlier load.
            usedKeywords.Clear();

            var filePath = GetFilePath();
            if (System.IO.File.Exists(filePath))
            {
                using (var fileStream = System.IO.File.OpenRead(filePath))
                {
                    using (var binaryReader = new System.IO.BinaryReader(fileStream))
                    {
                        var entryCount = binaryReader.ReadInt32();
                        for (int i = 1; i <= entryCount; i++)
                        {
                            var list = new List<Int32>();
                            // BinaryReader.ReadString reads the length-prefixed string that
                            // BinaryWriter.Write(String) wrote, so the record order must match
                            // Save exactly: entry count, then per entry key, list count and that
                            // many Int32 values. Dictionary.Add throws on a repeated key, and a
                            // short or damaged file throws EndOfStreamException; neither is caught
                            // here.
                            usedKeywords.Add(binaryReader.ReadString(), list);
                            int valueCount = binaryReader.ReadInt32();
                            for (int j = 1; j <= valueCount; j++)
                            {
                                list.Add(binaryReader.ReadInt32());
                            }
                        }
                    }
                }
            }
        }
        String GetFilePath()
        {
            return System.IO.Path.Combine(_folderProvider.Folder, "Suggestion_UsedKeywords.dat");
        }
    }
}
