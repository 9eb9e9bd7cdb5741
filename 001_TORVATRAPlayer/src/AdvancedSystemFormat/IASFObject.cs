using System;

namespace TORVATRA.Player.AdvancedSystemFormat
{
    /// <summary>
    /// Advanced Systems Format (ASF) オブジェクト
    /// </summary>
    public interface IASFObject
    {
        /// <summary>
        /// オブジェクトＩＤ
        /// </summary>
        Guid ObjectGuid
        {
            get;
        }

        /// <summary>
        /// オブジェクトサイズ
        /// </summary>
        ulong ObjectSize
        {
            get;
        }

        /// <summary>
        /// オブジェクトのデータ
        /// </summary>
        byte[] Data
        {
            get;
        }
    }

}
