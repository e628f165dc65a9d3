using MineLor;
using System;

namespace VietnameseInput
{
    public sealed class UserFolderProvider : IFolderProvider
    {
        string _folder;

        public UserFolderProvider()
        {
        }

        public String Folder
        {
            get
            {
                // The folder is found once and cached; later reads never touch the disk again.
                if (_folder == null)
                {
                    _folder = FindFolder();
                }
                return _folder;
            }
        }

        String FindFolder()
        {
            String programDirectory = AppPath.GetDirectory();

            // The portable "User" folder beside the program wins when it already has a settings
            // file; otherwise the per-user folder is used if it has one, and only then is the
            // portable folder created or tested.
            var portableDirectory = System.IO.Path.Combine(programDirectory, "User");
            if (System.IO.File.Exists(
                System.IO.Path.Combine(portableDirectory, "LuaChon.Ini")))
                return portableDirectory;

            var perUserDirectory = System.IO.Path.Combine(
                            System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "MineLor"),
                            "GoTiengVietFx");

            if (System.IO.File.Exists(
                System.IO.Path.Combine(perUserDirectory, "LuaChon.Ini")))
                return perUserDirectory;

            try
            {
                if (!System.IO.Directory.Exists(portableDirectory))
                {
                    System.IO.Directory.CreateDirectory(portableDirectory);
                }
                else
                {
                    // The folder exists but holds no settings file; creating and closing a
                    // throwaway file with DeleteOnClose checks that it is writable without leaving
                    // anything behind. If access is refused the catch falls back to the per-user
                    // application data folder.
                    System.IO.File.Create(
                        System.IO.Path.Combine(portableDirectory, "LuaChon.Ini"), 1024, System.IO.FileOptions.DeleteOnClose).Close();
                }

                return portableDirectory;
            }
            catch (UnauthorizedAccessException)
            {
                return perUserDirectory;
            }
        }
    }
}
