using System;

namespace TORVATRA.Player.DMV
{
    /// <summary>
    /// チャンクの種類
    /// </summary>
    public enum ChunkType
    {
        /// <summary>
        /// Kinds of chunk that a ChunkInfo can describe.
        /// </summary>
        MANI,
        ISMV,
        ISMA,
        META
    }

    /// <summary>
    /// チャンクの情報クラス
    /// </summary>
    public class ChunkInfo
    {
        /// <summary>
        /// チャンク種類
        /// </summary>
        public ChunkType Type { get; set; }

        /// <summary>
        /// チャンクのURI
        /// </summary>
        public Uri Uri { get; set; }

        /// <summary>
        /// 各チャンクの先頭位置
        /// </summary>
        public ulong Offset { get; set; }

        /// <summary>
        /// 各チャンクのBOXの数
        /// </summary>
        public uint Count { get; set; }
    }
}
