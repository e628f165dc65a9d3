/*
 * Exposes a single folder path, as a string, through a read-only property.
 */
using System;

namespace VietnameseInput
{
    public interface IFolderProvider
    {
        String Folder { get; }
    }
}
