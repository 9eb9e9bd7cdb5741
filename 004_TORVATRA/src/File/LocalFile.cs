/*
 * Implements IFile directly on System.IO, each member a thin wrapper over File, Directory or
 * FileInfo. Exceptions from those calls, such as a missing file or denied access, reach the caller
 * unchanged.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace TORVATRA.File
{
    /// <summary>
    /// ローカルのファイルシステムに対する IFile。
    /// </summary>
    public class LocalFile : IFile
    {
        public bool FileExists(string path) { return System.IO.File.Exists(path); }
        public bool DirectoryExists(string path) { return Directory.Exists(path); }
        public Stream OpenReadFile(string path) { return System.IO.File.OpenRead(path); }
        /// <summary>
        /// File.Create truncates an existing file and returns a writable stream the caller must
        /// dispose.
        /// </summary>
        public Stream OpenWriteFile(string path) { return System.IO.File.Create(path); }
        public byte[] ReadFile(string path) { return System.IO.File.ReadAllBytes(path); }
        /// <summary>
        /// Replaces any existing file.
        /// </summary>
        public void WriteFile(string path, byte[] data) { System.IO.File.WriteAllBytes(path, data); }
        public void DeleteFile(string path) { System.IO.File.Delete(path); }
        public void CreateDirectory(string path) { Directory.CreateDirectory(path); }
        /// <summary>
        /// The delete is recursive, so everything inside the directory goes too.
        /// </summary>
        public void DeleteDirectory(string path) { Directory.Delete(path, true); }
        /// <summary>
        /// Throws for a missing file rather than returning 0.
        /// </summary>
        public long FileSize(string path) { return new FileInfo(path).Length; }

        public void TouchFile(string path)
        {
            // An existing file only gets its last write time set to now; otherwise an empty file
            // is created and its stream closed at once.
            if (FileExists(path)) { System.IO.File.SetLastWriteTime(path, System.DateTime.Now); }
            else { System.IO.File.Create(path).Dispose(); }
        }

        /// <summary>フォルダ内のファイル名（パスを除く）の一覧</summary>
        public IList<string> GetFileNames(string path, string pattern = "*")
        {
            // Searches only the folder itself, with * and ? wildcards, and strips the directory
            // from each path.
            return Directory.GetFiles(path, pattern).Select(Path.GetFileName).ToList();
        }
    }
}
