/*
 * Singleton, built when the class is first used, that works out the starting folder and file for
 * local playback when the app runs out of browser; in the browser all of its properties stay null.
 * It first reads dir= and file= values from the host source query. If there is no dir= value and
 * the system is macOS, it reads the first line of a per-service path file under the user's
 * Application Support folder and, if that line names an existing file, splits it into folder and
 * file name. A folder that is still blank after that falls back to the user's Videos folder.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Interop;
using System.Windows.Browser;
using System.Windows.Resources;
using TORVATRA.Log;
using TORVATRA.Environment;

namespace TORVATRA.Player.Silverlight.Settings{
	public class LocalFileAssociationSettings
	{
		#region 共通メソッド
		private static LocalFileAssociationSettings _instance = new LocalFileAssociationSettings();
		public static LocalFileAssociationSettings getInstance()
		{
			return _instance;
		}
		#endregion

		#region コンストラクタ／デストラクタ
		/// <summary>
		/// コンストラクタ
		/// </summary>
		private LocalFileAssociationSettings()
		{
			if(!Application.Current.IsRunningOutOfBrowser)
			{
				return;
			}

			bool isOSX = System.Environment.OSVersion.Platform == PlatformID.MacOSX;

			SilverlightHost host = Application.Current.Host;
			Query = host.Source.Query;
			int dirIndex = Query.IndexOf("dir=");
			if(dirIndex != -1)
			{
				// The value runs from "dir=" up to the next "&" and is decoded after that, so an
				// encoded "&" inside the path stays in it.
				CurrentPath = Query.Substring(dirIndex + 4);
				int dirEnd = CurrentPath.IndexOf('&');
				if(dirEnd != -1)
				{
					CurrentPath = CurrentPath.Substring(0, dirEnd);
				}
				CurrentPath = HttpUtility.UrlDecode(CurrentPath);
				// A trailing separator is added so callers can simply append a file name. An empty
				// "dir=" value is left empty.
				if(CurrentPath.Length > 0 && CurrentPath[CurrentPath.Length - 1] != '/' && CurrentPath[CurrentPath.Length - 1] != '\\')
				{
					CurrentPath += isOSX ? '/' : '\\';
				}
			}
			int fileIndex = Query.IndexOf("file=");
			if(fileIndex != -1)
			{
				FileName = Query.Substring(fileIndex + 5);
				int fileEnd = FileName.IndexOf('&');
				if(fileEnd != -1)
				{
					FileName = FileName.Substring(0, fileEnd);
				}
				FileName = HttpUtility.UrlDecode(FileName);
			}

			// Any dir= parameter ends the lookup here, so neither the path file nor the Videos
			// fallback applies.
			if(CurrentPath != null)
			{
				return;
			}

			if(isOSX)
			{
				string resourcePath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments);
				// A Documents path is cut back to its parent, for example "/Users/x/Documents"
				// becomes "/Users/x", before the Library path is appended.
				if(resourcePath.IndexOf(@"Documents") != -1)
				{
					resourcePath = resourcePath.Substring(0, resourcePath.LastIndexOf('/'));
				}
				resourcePath += @"/Library/Application Support/TORVATRA/";
				// The file name depends on the service type; an unlisted type leaves the path
				// ending in the folder, for which File.Exists returns false.
				switch(ServiceCode.Instance.ServiceTypeValue)
				{
				case ServiceCode.ServiceType.TORVATRA:
					resourcePath += "EvteNorPlayPath";
					break;
				case ServiceCode.ServiceType.CalnoNia:
					resourcePath += "CalnoNiaPlayPath";
					break;
				case ServiceCode.ServiceType.ALVERO:
					resourcePath += "EvteNorForAlveroPlayPath";
					break;
				case ServiceCode.ServiceType.TELMETIA:
					resourcePath += "EvteNorForTELMETIAPlayPath";
					break;
				case ServiceCode.ServiceType.AldaTra:
					resourcePath += "AldaTraPlayerPlayPath";
					break;
				case ServiceCode.ServiceType.Calritra:
					resourcePath += "EvteNorForCalritraPlayPath";
					break;
				case ServiceCode.ServiceType.IxviRelDotCom:
					resourcePath += "EvteNorPlayPath";
					break;
				case ServiceCode.ServiceType.Dorrorel:
					resourcePath += "RenmeVoPlayPath";
					break;
				}

                if(System.IO.File.Exists(resourcePath))
				{
					var stream = System.IO.File.Open(resourcePath, FileMode.Open);
					StreamReader streamReader = new StreamReader(stream);
					// Only the first line is used; an empty file gives null and changes nothing.
					string picked = (streamReader.Peek() >= 0) ? streamReader.ReadLine() : null;
					streamReader.Close();
					streamReader.Dispose();
					stream.Close();
					stream.Dispose();

					if(!String.IsNullOrWhiteSpace(picked) && System.IO.File.Exists(picked))
					{
						// A '/' separator is used because this branch runs only on macOS.
						CurrentPath = Path.GetDirectoryName(picked) + '/';
						FileName = Path.GetFileName(picked);
					}
				}
			}

			if(String.IsNullOrWhiteSpace(CurrentPath))
			{
				CurrentPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyVideos) + (isOSX ? '/' : '\\');
			}
		}
		#endregion

		#region プロパティ
		/// <summary>
		/// 起動時のクエリ文字列
		/// </summary>
		public string Query { get; private set; }
		/// <summary>
		/// カレントディレクトリパス
		/// </summary>
		public string CurrentPath { get; set; }
		/// <summary>
		/// 指定ファイル名
		/// </summary>
		public string FileName { get; private set; }
		#endregion
	}
}
