/*
 * Checks and holds the player's start-up parameters, read once from a string dictionary into
 * read-only properties. getInstance creates the single instance from the first non-null dictionary
 * and later returns it unchanged; UpdateInstance replaces it outright. The constructor reads keys
 * in a fixed order, because Action decides whether Service and FirstPlay are required and which
 * playlist class parses List. parseParam and parseIntParam turn missing, blank or non-numeric
 * values into parameter exceptions tagged with each key's number.
 */
#region Using

using System;
using System.Collections.Generic;
using TORVATRA.Error;
using TORVATRA.Log;
using TORVATRA.Player;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.WWW;

#endregion

namespace TORVATRA.Player.Settings
{
	/// <summary>
	/// 初期化パラメータ管理クラスです。<br/>
	/// シングルトン。インスタンスの取得は<br/>
	/// [[ InitParams.getInstance(initParams as IDictionary<string, string>) ]]
	/// を呼び出すと取得ができます。
	/// </summary>
	public class InitParams
	{
		/// <summary>
		/// インスタンスを初期化します。<br/>
		/// 渡された引数のディクショナリ
		/// </summary>
		/// <param name="initParams">初期化パラメータ。null許可。</param>
		/// <returns>１つだけ作られる初期化パラメータクラスの参照</returns>
		public static InitParams getInstance(IDictionary<string, string> initParams = null)
		{
			// Once an instance exists, later arguments are ignored. A call with no argument before
			// the first creation returns null.
			if (initParams != null && initParams_ == null)
			{
				initParams_ = new InitParams(initParams);
			}
			return initParams_;
		}

		/// <summary>
		/// 外部統合時、ＷＥＢ初期化情報を受け取ってから
		/// 初期化パラメータの更新を行いたいので
		/// そのためのメソッド・・・（引数チェック無し）
		/// </summary>
		/// <param name="initParams"></param>
		/// <returns></returns>
		public static InitParams UpdateInstance(IDictionary<string, string> initParams)
		{
			// Replaces the stored instance even when one exists. A null or empty dictionary throws
			// inside the constructor before the assignment, so the previous instance stays in
			// place.
			return initParams_ = new InitParams(initParams);
		}

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="initParams">初期化パラメータ</param>
		private InitParams(IDictionary<string, string> initParams)
		{
			if (initParams == null)
			{
				throw new ArgumentNullAssert("initParams", 0, _errorType);
			}

			if (initParams.Count == 0)
			{
				throw new ArgumentEmptyAssert("initParams", 0, _errorType);
			}

			// Only the exact, case-sensitive string "True" turns on AutoPlay; "true" or a missing
			// key gives false.
			this.AutoPlay = "True".Equals(this.parseParam(initParams, "AutoPlay", false, 1));

			// Action
			this.Action = this.parseParam(initParams, "Action", true, 2);

			// Action must be sample, promotion, playlist, sst or livelod; promotion passes through
			// IsPlaySample.
			if (IsPlaySample == false && IsPlayPurchased == false && IsLiveLOD == false)
			{
				throw new ParameterException("Action", 2, _errorType, CommonType.PARSE_MISTYPE, Action);
			}

			// Service
			this.Service = this.parseParam(initParams, "Service", IsPlayPurchased, 3);

			// Service is required only for purchased playback and must then be digital, videos,
			// monthly or channels. For other actions it is stored without a check.
			if (IsPlayPurchased && IsPlayDigital == false && IsPlayMonthly == false)
			{
				throw new ParameterException("Service", 3, _errorType, CommonType.PARSE_MISTYPE, Service);
			}

			// GroupId
			this.GroupID = -1;
			// GroupID is -1 when the key is absent. It is 0 when the key is present with a blank
			// value, because parseIntParam returns 0 for a blank optional value.
			if (initParams.ContainsKey("GroupId"))
			{
				this.GroupID = this.parseIntParam(initParams, "GroupId", 4, false);
			}

			// List
			string listValue = this.parseParam(initParams, "List", false, 5);
			// The playlist class follows the action in this order: purchased, then promotion, then
			// livelod. Any remaining action, which is sample, uses SamplePlaylist.
			if (listValue != null)
			{
				// List文字列のパース
				if ( IsPlayPurchased )
					Playlist = new PurchasedPlaylist(listValue);
				else if ( IsPlayPromotion )
					Playlist = new PromotionPlaylist(listValue);
				else if ( IsLiveLOD )
				{
					Playlist = new LODLivePlaylist(listValue);
					// Live playback always starts automatically, whatever the AutoPlay parameter
					// said.
					AutoPlay = true;
				}
				else Playlist = new SamplePlaylist(listValue);

				// FirstPlay
				this.FirstPlay = this.parseIntParam(initParams, "FirstPlay", 6, IsPlayPurchased);
				// FirstPlay is required for purchased playback. An absent optional value gives 0,
				// and an explicit -1 is mapped to 0. It must then index an existing item: with 3
				// items, 0 to 2 pass and 3 throws.
				this.FirstPlay = this.FirstPlay == -1 ? 0 : this.FirstPlay;
				if (this.Playlist.Item.Count <= FirstPlay || FirstPlay < 0)
				{
					throw new ParameterException("FirstPlay", 6, _errorType, CommonType.PARSE_MISTYPE, FirstPlay);
				}
			}
			else if (IsPlayPromotion)
			{
				// Promotion is the only action that may leave out List. It gets an empty
				// PromotionPlaylist, and FirstPlay stays 0.
				Playlist = new PromotionPlaylist();
			}
			else
			{
				if (listValue == null)
				{
					// For any other action, reaching this branch means List was absent, so the
					// parameters are rejected.
					throw new ParameterNullException("List", 5, _errorType);
				}
				if (string.IsNullOrWhiteSpace(listValue))
				{
					throw new ParameterEmptyException("List", 5, _errorType);
				}
			}

			// Category
			this.Category = this.parseParam(initParams, "Category", false, 7);

			// st48m
			this.ST48m = !string.IsNullOrWhiteSpace(this.parseParam(initParams, "st48m", false, 8));

			// ST48m, set just above, is true when st48m has any non-blank value. viewflag is kept
			// as raw text, or null when absent.
			this.ViewFlag = this.parseParam(initParams, "viewflag", false, 9);

			// Volume
			String volume = this.parseParam(initParams, "Volume", false, 10);
			// An absent or blank Volume gives -1, meaning not specified. Otherwise it must parse
			// as an integer from 0 to 100 inclusive: "150" throws ParameterException and "abc"
			// throws ParameterParseFailed.
			if (string.IsNullOrWhiteSpace(volume))
			{
				this.Volume = -1;
			}
			else
			{
				this.Volume = this.parseIntParam(initParams, "Volume", 10, false);
				if (Volume < 0 || 100 < Volume)
				{
					throw new ParameterException("Volume", 10, _errorType, CommonType.PARSE_MISTYPE, Volume);
				}
			}

			// Time
			this.Time = this.parseIntParam(initParams, "Time", 11, false);

			// 最後にバージョン情報を取得
			this.ApplicationVersion = TORVATRA.Environment.ServiceCode.Instance.ApplicationVersion;

			// Time, read above, is 0 when absent or blank. The version is read only after every
			// parameter has passed, so a rejected dictionary never reaches it.
			log.Debug("初期設定パラメータ");
			log.Debug("AutoPlay :" + AutoPlay);
			log.Debug("Service  :" + Service);
			log.Debug("GroupID  :" + GroupID);
			log.Debug("List     :" + listValue);
			log.Debug("FirstPlay:" + FirstPlay);
			log.Debug("Category :" + Category);
			log.Debug("st48m    :" + ST48m);
			log.Debug("viewflag :" + ViewFlag);
			log.Debug("Volume   :" + Volume);
			log.Debug("Time     :" + Time);
			log.Debug("AppVer   :" + ApplicationVersion);
		}

		/// <summary>
		/// 初期化パラメータの自動再生設定を取得(true false)
		/// 再生速度重視の人向け。再生するだけなので、自由にコントロールしたい人は使わなくてもよい。
		/// </summary>
		public Boolean AutoPlay { get; private set; }

		/// <summary>
		/// 初期化パラメータの再生実行内容を返します。<br/>
		/// [sample, promotion, playlist, sst, livelod]
		/// </summary>
		public String Action { get; private set; }

		/// <summary>
		/// サンプル再生か
		/// </summary>
		public Boolean IsPlaySample
		{
			// Also true for promotion, which is how the Action check accepts promotion.
			get { return "sample".Equals(this.Action) || "promotion".Equals(this.Action); }
		}


		/// <summary>
		/// プロモーション再生か
		/// </summary>
		public Boolean IsPlayPromotion
		{
			get { return "promotion".Equals(this.Action); }
		}


		/// <summary>
		/// 購入動画再生か
		/// </summary>
		public Boolean IsPlayPurchased
		{
			get { return "playlist".Equals(this.Action) || "sst".Equals(this.Action); }
		}

		/// <summary>
		/// ライブチャンネル再生か
		/// </summary>
		public Boolean IsLiveLOD
		{
			// Action値としてはlivelod
			get { return "livelod".Equals(this.Action); }
		}

		/// <summary>
		/// 初期化パラメータの本編実装内容を返します。<br/>
		/// [digital, videos, monthly, channels]
		/// </summary>
		public String Service { get; private set; }

		/// <summary>
		/// デジタル動画再生か
		/// </summary>
		public Boolean IsPlayDigital
		{
			get { return "digital".Equals(this.Service) || "videos".Equals(this.Service); }
		}

		/// <summary>
		/// チャンネル動画再生か
		/// </summary>
		public Boolean IsPlayMonthly
		{
			get { return "monthly".Equals(this.Service) || "channels".Equals(this.Service); }
		}

		/// <summary>
		/// グループＩＤ
		/// </summary>
		public int GroupID { get; private set; }

		/// <summary>
		/// 初期化のプレイリスト情報
		/// </summary>
		public IPlaylist Playlist { get; private set; }

		/// <summary>
		/// 初期化パラメータの再生開始地点情報をもちます。
		/// </summary>
		public int FirstPlay { get; private set; }

		/// <summary>
		/// カテゴリーＩＤ
		/// </summary>
		public String Category { get; private set; }

		/// <summary>
		/// ４８ｍｍフラグ
		/// </summary>
		public Boolean ST48m { get; private set; }

		/// <summary>
		/// ビューフラグ
		/// </summary>
		public String ViewFlag { get; private set; }

		/// <summary>
		/// 初期化パラメータのボリューム値を返します。<br/>
		/// もし有効な値が指定されていない時は -1 を返します。
		/// </summary>
		public int Volume { get; private set; }

		/// <summary>
		/// 初期化パラメータの再生時間を取得
		/// </summary>
		public int Time { get; private set; }

		/// <summary>
		/// アプリケーションバージョン
		/// </summary>
		public String ApplicationVersion { get; private set; }

		/// <summary>
		/// 初期化パラメータから指定した項目を取り出します。
		/// </summary>
		/// <param name="initParams">初期化パラメータ</param>
		/// <param name="key">パラメータ名</param>
		/// <param name="isMust">必須判定のフラグ</param>
		/// <returns>値</returns>
		private string parseParam(IDictionary<string, string> initParams, string key, bool isMust = false, int parameterNumber = 0)
		{
			// 初期化パラメータ取出
			string param = initParams.ContainsKey(key) ? initParams[key] : null;
			// その項目が必須か特別判定が必要な項目なら state error。
			if (isMust)
			{
				// An absent key gives null. For a required key, both null and whitespace-only
				// values throw. An optional key returns whatever text was stored, blanks included.
				if (param == null)
				{
					throw new ParameterNullException(key, parameterNumber, _errorType);
				}
				if (string.IsNullOrWhiteSpace(param))
				{
					throw new ParameterEmptyException(key, parameterNumber, _errorType);
				}
			}
			return param;
		}

		/// <summary>
		/// 初期化パラメータから指定した項目をint型で取り出します。
		/// </summary>
		/// <param name="initParams">初期化パラメータ</param>
		/// <param name="key">パラメータ名</param>
		/// <param name="argumentNumber">引数を特定する番号</param>
		/// <param name="isMust">
		/// この項目が必須かどうかの判定のフラグ<br/>
		/// False: 不要<br/>
		/// True: 必要</param>
		/// <returns>値</returns>
		private int parseIntParam(IDictionary<string, string> initParams, string key, int argumentNumber, bool isMust = false)
		{
			// 文字列取得
			string param = this.parseParam(initParams, key, isMust, argumentNumber);
			// An optional blank or absent value becomes 0, the same as an explicit "0". Required
			// values have already been checked by parseParam.
			if (isMust == false && string.IsNullOrWhiteSpace(param))
			{
				return 0;
			}

			try
			{
				// 変換して返す
				return int.Parse(param);
			}
			catch (Exception e)
			{
				// Text that int.Parse rejects, whether non-numeric or out of range, is rethrown as
				// ParameterParseFailed carrying the key, its number and the raw value.
				throw new ParameterParseFailed(key, argumentNumber, e, _errorType, param);
			}
		}

		/// <summary> インスタンス </summary>
		private static InitParams initParams_ = null;

		/// <summary> ログ </summary>
		private static readonly Logger log = new Logger(typeof(InitParams));

		// <summary> エラーコードプロセスタイプ </summary>
		private static readonly ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Player, MinorCode.Settings, ProcessType.INITPARAM);
	}
}
