/*
 * File and directory operations on string paths, handled as streams, whole byte arrays or name
 * lists.
 */
using System.Collections.Generic;
using System.IO;
namespace TORVATRA.File
{
    public interface IFile
    {
        bool FileExists(string path);
        bool DirectoryExists(string path);
        Stream OpenReadFile(string path);
        Stream OpenWriteFile(string path);
        byte[] ReadFile(string path);
        void WriteFile(string path, byte[] data);
        void DeleteFile(string path);
        void CreateDirectory(string path);
        void DeleteDirectory(string path);
        void TouchFile(string path);
        long FileSize(string path);
        /// <summary>
        /// pattern defaults to "*"; as a C# default parameter, that value is compiled into each
        /// call that omits it.
        /// </summary>
        IList<string> GetFileNames(string path, string pattern = "*");
    }
}
