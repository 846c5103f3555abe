/*
 * Wraps the native scanner library USI.dll for a Windows CE form, with P/Invoke declarations,
 * status codes, struct layouts and events. The constructor creates a Callback message window and
 * registers its handle with USI_Register under message WM_USI. The native side then sends status
 * messages to that window, and Callback.WndProc forwards wParam and lParam to OnUSI, which raises
 * DataReady, ImageTrigger, ImageProgress, ImageReady or ErrorEvent. Default scanning is switched
 * off at construction, and when the top-level form closes the current settings are saved and the
 * registration is removed. Most public methods turn a nonzero native result into true.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Drawing;


namespace USICF
{
	// USIコンポーネントです
	public class USIClass
    {
		/// <summary>
		/// USI.dllで提供されるメソッドインポート宣言群
		/// </summary>
		#region ■USI.dllで提供される定義群■

		#region デフォルトスキャンメソッド
		// USI.dllで提供されているデフォルトスキャン系メソッド群
		[DllImport("USI.dll")]
		private static extern int USI_Register(IntPtr hWnd, uint msgId);
		/// <summary>
		/// Called only from parentForm_Closed, after the settings have been saved.
		/// </summary>
		[DllImport("USI.dll")]
		private static extern void USI_Unregister();

		/// <summary>
		/// Takes 1 to enable and 0 to disable; a zero return is treated as failure by EnableScanner
		/// and is ignored in the constructor.
		/// </summary>
		[DllImport("USI.dll")]
		private static extern int USI_EnableScan(int enable);
		#endregion

		#region データ受信系メソッド
		// USI.dllで提供されているデータ受信系メソッド群
		[DllImport("USI.dll")]
		private static extern uint USI_GetDataLength();
		/// <summary>
		/// Fills pData with up to len bytes and reports the barcode type through type; OnUSI treats
		/// a nonzero return as a successful read.
		/// </summary>
		[DllImport("USI.dll")]
		private static extern uint USI_GetData(byte[] pData, uint len, out uint type);
		/// <summary>
		/// Acknowledges a read; OnUSI calls it only after USI_GetData succeeds.
		/// </summary>
		[DllImport("USI.dll")]
		private static extern void USI_ReadOK();
		[DllImport("USI.dll")]
		private static extern int USI_Reset();
		/// <summary>
		/// Called by OnUSI when USI_GetData returns zero, so pending data is discarded instead of
		/// acknowledged.
		/// </summary>
		[DllImport("USI.dll")]
		private static extern void USI_ResetData();

		/// <summary>
		/// Windows CE conversion from multibyte text to UTF-16, used by OnUSI to turn the raw
		/// barcode bytes into a string.
		/// </summary>
		[DllImport("coredll.dll")]
		private static extern int MultiByteToWideChar(uint CodePage, uint dwFlags,
			byte[] lpMultiByteStr, int cbMultiByte,
			System.Text.StringBuilder lpWideCharStr, int cchWideChar);

		#endregion

		#region フォームスキャナ制御系メソッド
		// USI.dllで提供されているフォームスキャナ制御系メソッド群

		[DllImport("USI.dll")]
		private static extern IntPtr USI_GetImageBitmap(out Size sz);
		/// <summary>
		/// SaveImage calls this only after the file extension has passed its check.
		/// </summary>
		[DllImport("USI.dll")]
		private static extern int USI_SaveImageToFile(string sFilename, int compressionFactor);
		[DllImport("USI.dll")]
		private static extern int USI_StartAutoScan(uint interval);
		[DllImport("USI.dll")]
		private static extern void USI_StopAutoScan();
		[DllImport("USI.dll")]
		private static extern int USI_IsAutoScanning();
		[DllImport("USI.dll")]
		private static extern int USI_SetWorkingMode(int mode);

		#endregion

		#region 補助スキャンメソッド
		[DllImport("USI.dll")]
		private static extern void USI_EnablePromptMessage(int enable);
		[DllImport("USI.dll")]
		private static extern void USI_EnableErrorMessage(int enable);
		[DllImport("USI.dll")]
		private static extern uint USI_GetErrorInfo(StringBuilder buffer, uint len);
		[DllImport("USI.dll")]
		private static extern uint USI_GetLastSysError(StringBuilder buffer, uint len);

		/// <summary>
		/// SetHamster always passes length 4, opcode OP_SETNEW and the hamsterCmdTimeout of 3000.
		/// </summary>
		[DllImport("USI.dll")]
		private static extern int HAM_SendCommand_Set(UInt16 len, byte cmdID, byte opcode, byte setting, uint timeout);

		[DllImport("USI.dll")]
		private static extern int USI_SaveCurrentSettings();
		[DllImport("USI.dll")]
		private static extern int USI_SaveSettingsToFile(string fileName);
		[DllImport("USI.dll")]
		private static extern int USI_LoadSettingsFromFile(string fileName, int formulaOnly);

		[DllImport("USI.dll")]
		private static extern int USI_GetTerminator();
		[DllImport("USI.dll")]
		private static extern int USI_SetTerminator(int terminator);

		[DllImport("USI.dll")]
		private static extern int USI_GetBarcodeName(uint type, StringBuilder buffer, uint len);

		[DllImport("USI.dll")]
		private static extern int USI_GetGoodReadEcho(StringBuilder buffer, uint len);
		[DllImport("USI.dll")]
		private static extern int USI_SetGoodReadEcho(int mode, string soundFileName);
		#endregion

		#region TOHKEN（東研）製スキャンメソッド
		/// <summary>
		/// The struct goes by reference, so the native call can fill it; its field order must match
		/// the native layout exactly.
		/// </summary>
		[DllImport("USI.dll")]
		private static extern int Tohken_GetCurrentSettings(ref BCRCTL bcdctl);
		[DllImport("USI.dll")]
		private static extern int Tohken_ApplySettings(ref BCRCTL bcdctl);

		[DllImport("USI.dll")]
		private static extern int Tohken_GetBarcodeType(byte code);
		#endregion

		#region ADP（Aidon製）メソッド
		[DllImport("USI.dll")]
		private static extern int ADP_EnableDisableSymbology(int code, bool enable);
		#endregion

		#endregion


		// ウィンドウハンドル
		Callback msgUSI = null;
		/// <summary>
		/// Top-level form of the control passed to the constructor, kept so its Closed event can be
		/// hooked.
		/// </summary>
		Form parentForm;
		/// <summary>
		/// USI.dll）SDK操作用内部定義用
		/// </summary>
		#region ■USI.dllで提供される定義群■

		// USI_ステータスメッセージのキャッチメッセージ定義
		private const int SM_ERROR_SYS = 0x01;
		/// <summary>
		/// These status codes are compared with wParam in OnUSI; any value not listed there is
		/// ignored.
		/// </summary>
		private const int SM_ERROR = 0x02;
		private const int SM_DATAREADY = 0x05;
		private const int SM_TRIGGER = 0x0F;
		private const int SM_IMAGEREADY = 0x14;
		private const int SM_PROGRESS_IMAGE = 101;

		// BCRCTL構造体でのカスタマイズされているコードページ
		private const int CP_ACP = 0;	// the system default Windows ANSI code page

		/// <summary>
		/// Hamsterに専用のコマンド種別定義群
		/// </summary>
		#region ■Hamsterに専用のコマンド種別定義群■
		/// <summary>
		/// Hamsterにプロトコル操作用のオペレーションコードのカテゴリ定義
		/// </summary>
		private enum OPCode : byte
		{
			/// <summary>
			/// Only OP_SETNEW is sent by this class, as the opcode byte in SetHamster.
			/// </summary>
			OP_SETNEW			= 0x0,
			OP_SETDEFAULT		= 0x1,
			OP_READCURRENT		= 0x2,
			OP_SPECIAL			= 0x3
		};

		public enum EchoMode
		{
			/// <summary>
			/// GetGoodReadEcho casts the native int to this type, and SetGoodReadEcho casts it back
			/// to int.
			/// </summary>
			GRE_PLAYSOUND = 0x0,
			GRE_BEEP = 0x1,
			GRE_NONE = 0x2
		}

		public enum HHPSymbology
		{
			/// <summary>
			/// Values run in order from 0 to 35 with no gaps.
			/// </summary>
			SYM_AZTEC       = 0,
			SYM_MESA        = 1,
			SYM_CODABAR     = 2,
			SYM_CODE11      = 3,
			SYM_CODE128     = 4,
			SYM_CODE39      = 5,
			SYM_CODE49      = 6,
			SYM_CODE93      = 7,
			SYM_COMPOSITE   = 8,
			SYM_DATAMATRIX  = 9,
			SYM_EAN8        =10,
			SYM_EAN13       =11,
			SYM_INT25       =12,
			SYM_MAXICODE    =13,
			SYM_MICROPDF    =14,
			SYM_OCR         =15,
			SYM_PDF417      =16,
			SYM_POSTNET     =17,
			SYM_QR          =18,
			SYM_RSS         =19,
			SYM_UPCA        =20,
			SYM_UPCE0       =21,
			SYM_UPCE1       =22,
			SYM_ISBT        =23,
			SYM_BPO         =24,
			SYM_CANPOST     =25,
			SYM_AUSPOST     =26,
			SYM_IATA25      =27,
			SYM_CODABLOCK   =28,
			SYM_JAPOST      =29,
			SYM_PLANET      =30,
			SYM_DUTCHPOST   =31,
			SYM_MSI         =32,
			SYM_TLCODE39    =33,
			SYM_MATRIX25    =34,
			SYM_KORPOST     =35,
			/// <summary>
			/// Equals the number of members before it, 0 through 35; SYM_ALL at 100 lies outside
			/// that range.
			/// </summary>
			NUM_SYMBOLOGIES =36,
			SYM_ALL         =100
		};

		/// <summary>
		/// Hamsterにプロトコル操作用の待機時間
		/// </summary>
		const uint hamsterCmdTimeout = 3000;

		#endregion

		/// <summary>
		/// FC100シリーズ専用操作用の構造体
		/// </summary>
		#region ■TOHKEN（東研）製のデータ型定義群■

		/// <summary>
		/// FC100シリーズ専用の共通設定構造体
		/// </summary>
		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
		public struct BCRCMN
		{
			/// <summary>
			/// Seven ushort fields in sequential layout, 14 bytes; changing their order or type
			/// shifts every field of BCRCTL that follows.
			/// </summary>
			public ushort bMirrorImage;
			public ushort bAddSymbolInfo;
			public ushort bConvAscii;
			public ushort nLabelNum;
			public ushort nReserved;
			public ushort nAddPosMode;
			public ushort nDecodeLimit;
		};

		/// <summary>
		/// FC100シリーズ専用の共通設定構造体ー＞BCRCMNを介して、各バーコードの設定へ移動
		/// </summary>
		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
		public struct BCRPRM
		{
			/// <summary>
			/// Five ushort fields, 10 bytes per symbology entry in BCRCTL.
			/// </summary>
			public ushort fMode;	// 共通設定
			public ushort nMin;	// 読み取り桁数の最小値
			public ushort nMax;	// 読み取り桁数の最大値
			public ushort nStart;	// 切り出し開始位置
			public ushort nEnd;	// 切り出し終了位置
		};

		/// <summary>
		/// FC100シリーズ専用の共通設定構造体ー＞BCRCMNを介して、各バーコードの設定へ移動
		/// </summary>
		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
		public struct BCRCTL
		{
			/// <summary>
			/// One BCRCMN followed by sixteen BCRPRM entries: 14 + 16 × 10 = 174 bytes, with no
			/// padding because every field is a ushort.
			/// </summary>
			public BCRCMN bcrCommon;		// 共通設定
			public BCRPRM bcrCODABAR;		//	CODABAR
			public BCRPRM bcrCODE39;		//	CODE39
			public BCRPRM bcrITF;			//	ITF
			public BCRPRM bcrUPCEAN;		//	UPCEAN
			public BCRPRM bcrCODE128;		//	CODE128
			public BCRPRM bcrEAN128;		//	EAN128
			public BCRPRM bcrCODE93;		//	CODE93
			/// <summary>
			/// The reserved slots keep the offsets of the later entries in the places the native
			/// side expects.
			/// </summary>
			public BCRPRM bcrReserved7;	//	予約枠
			public BCRPRM bcrPDF417;		//	PDF417
			public BCRPRM bcrQRCode;		//	QRCode
			public BCRPRM bcrDataMatrix;	//	データマトリックスコード
			public BCRPRM bcrMaxiCode;		//	MAXIコード
			public BCRPRM bcrPostalCode;	//	郵便コード
			public BCRPRM bcrRSSCode;		//	RSSコード
			public BCRPRM bcrComposite;	//	コンポジット
			public BCRPRM bcrReserved16;	//	予約枠
		};

		#endregion
		#endregion
		#region ■デリゲートイベント定義群■

		/// <summary>
		/// Fired when bar code data was retrieved from a bar code reader
		/// </summary>
		public event USIEventHandler DataReady;

		/// <summary>
		/// Fired when trigger event occurred
		/// </summary>
		/// <remarks>Only for Image Scanner</remarks>
		public event ImageTriggerEventHandler ImageTrigger;

		/// <summary>
		/// 処理が進行中に完了状態の更新イベント
		/// </summary>
		/// <remarks>Only for Image Scanner</remarks>
		public event ImageProgressEventHandler ImageProgress;

		/// <summary>
		/// 処理が完了した段階で完了状態を通知するイベント
		/// </summary>
		/// <remarks>Only for Image Scanner</remarks>
		public event ImageReadyEventHandler ImageReady;

		/// <summary>
		/// エラー発生時に、エラー状態を通知するイベント
		/// </summary>
		public event ErrorEventHandler ErrorEvent;

		/// <summary>
		/// バーコードが読み取った時のイベント通知のデリゲート
		/// </summary>
		/// <param name="sender">Instance</param>
		/// <param name="e">Event data</param>
		public delegate void USIEventHandler(object sender, USIEventArgs e);
		/// <summary>
		/// 取り込んだ画像を記録する処理が進行したときに発生するイベントのデリゲート
		/// </summary>
		/// <param name="sender">Instance</param>
		/// <param name="e">Event data</param>
		public delegate void ImageProgressEventHandler(object sender, ImageProgressEventArgs e);
		/// <summary>
		/// 画像をメモリーに読み込む処理が完了したときに発生するイベントのデリゲート
		/// </summary>
		/// <param name="sender">Instance</param>
		/// <param name="e">Event data</param>
		public delegate void ImageReadyEventHandler(object sender, EventArgs e);
		/// <summary>
		/// 画像を取り込むタイミングで、処理を呼ばれるイベントのデリゲート
		/// </summary>
		/// <param name="sender">Instance</param>
		/// <param name="e">Event data</param>
		public delegate void ImageTriggerEventHandler(object sender, EventArgs e);
		/// <summary>
		/// エラーが発生したときに、エラー情報を通知するためのイベントのデリゲート
		/// </summary>
		/// <param name="sender">Instance</param>
		/// <param name="e">Event data</param>
		public delegate  void ErrorEventHandler(object sender, ErrorEventArgs e);

		#endregion

		// USI_SetWorkingModeで使用される操作モード定義
		public enum WorkingMode
		{
			/// <summary>
			/// Implicit values 0 and 1, passed as int to USI_SetWorkingMode.
			/// </summary>
			SWM_BARCODE,// バーコードモード（1次元、2次元）
			SWM_IMAGE   // イメージモード
		};

		// 設定ファイルの中でターミネータに関してを記載したもの
		public enum TerminatorType
		{
			/// <summary>
			/// Cast directly to and from the native int in GetTerminator and SetTerminator, so
			/// these numbers must stay as they are.
			/// </summary>
			TERMINATOR_ENTER    = 0,	// ENTER（XPの場合は0xd01c、他の場合は0xd）
			TERMINATOR_RETURN   = 1,	// RETURN（XPの場合は0xd01c、他の場合は0xd）
			TERMINATOR_LINEFEED = 2,	// LINEFEED（0xa）
			TERMINATOR_NONE     = 3,	// None
			TERMINATOR_ENTERENTER = 4	// EnterEnter
		};

		#region USIClassコンストラクタ
		/// <summary>
		/// Construct
		/// </summary>
		public USIClass(System.Windows.Forms.Form parent)
		{
			// register for USI_STATUS messages
            msgUSI = new Callback(this);
			
			// The Callback window must exist before this call because its Hwnd is the target of
			// the status messages; a zero return aborts construction with an exception.
			if (USI_Register(msgUSI.Hwnd, Callback.WM_USI) == 0)
				throw new ApplicationException("USI register failed!");

			// make sure default scan mode is off before using component.
			// or it will confuse the other scanner module if it's enabled.
			USI_EnableScan(0);

			//フォームクローズを取得されたとき
			this.parentForm = (parent.TopLevelControl as Form);
			// If the parent's top-level control is not a Form, parentForm is null and this line
			// throws NullReferenceException.
			this.parentForm.Closed += new EventHandler(parentForm_Closed);
		}

		/// <summary>
		/// Settings are saved before unregistering, while the native library is still registered.
		/// </summary>
		private void parentForm_Closed(object sender, EventArgs e)
		{
			USI_SaveCurrentSettings();
			USI_Unregister();
		}

		/// <summary>
		/// USI_Registerで登録したCALLBACK機能を介して、SDKからの情報を、アプリケーションに還元する処理
		/// </summary>
		/// <param name="wpa">SDKからの情報種別</param>
        /// <param name="lpa">情報種別に伴う検索結果（エラーならエラーコード等々）</param>
		internal void OnUSI(IntPtr wpa, IntPtr lpa)
		{
			// status messages from usi.dll
			switch (wpa.ToInt32())
			{
				// Reads the data length, fetches the bytes, acknowledges or resets, converts the
				// text, looks up the barcode name and raises DataReady.
				case SM_DATAREADY:
					uint len = USI_GetDataLength();
					// A new byte array is zero-filled, so the two extra bytes end the text with
					// NUL; for a reported length of 10, the buffer is 12 bytes.
					len += 2;					// append trailing NUL for MultiByteToWideChar()

					byte[] data = new byte[len];
					uint type;
					// The type filled in here is later used both for the name lookup and for
					// USIEventArgs.
					if (USI_GetData(data, len, out type) != 0)
					{
						USI_ReadOK();

						// Capacity len is enough, because in an ANSI code page each input byte
						// yields at most one UTF-16 character.
						StringBuilder sb = new StringBuilder((int)len);
						MultiByteToWideChar(CP_ACP, 0, data, (int)len, sb, sb.Capacity);

						// The name buffer holds 64 characters, and its capacity is the length
						// passed to the native call.
						StringBuilder sName = new StringBuilder(64);
						USI_GetBarcodeName(type, sName, (uint)sName.Capacity);

						if (this.DataReady != null)
						{
							// The event fires inside WndProc, on the thread that owns the message
							// window, so handlers run before the message is passed to the base
							// WndProc.
							this.DataReady(this, new USIEventArgs(sb.ToString(), type, sName.ToString()));
						}
					}
					else
						USI_ResetData();

					break;

				// Image scanner trigger; it carries no data, only the notification.
				case SM_TRIGGER:	// Trigger event for Image Scanner
					if (ImageTrigger != null)
					    this.ImageTrigger(this, new EventArgs());
                    break;

				// lParam carries the completion percentage handed to ImageProgressEventArgs.
				case SM_PROGRESS_IMAGE:
					if (this.ImageProgress != null)
						ImageProgress(this, new ImageProgressEventArgs(lpa.ToInt32()));

                    break;
					
				// Signals that the image is in memory; no data is read here.
				case SM_IMAGEREADY:
					if (this.ImageReady != null)
						this.ImageReady(this, new EventArgs());
                    break;

				// USI_GetErrorInfo writes the description into a buffer of up to 1024 characters
				// and returns the error code.
				case SM_ERROR:
					{
						StringBuilder buf = new StringBuilder(1024);
						uint errNum = USI_GetErrorInfo(buf, (uint)buf.Capacity);
						if (this.ErrorEvent != null)
							this.ErrorEvent(this, new ErrorEventArgs(errNum, buf.ToString()));
						break;
					}
					
				// Same as SM_ERROR, but the code and text come from USI_GetLastSysError.
				case SM_ERROR_SYS:
					{
						StringBuilder buf = new StringBuilder(1024);
						uint errNum = USI_GetLastSysError(buf, (uint)buf.Capacity);
						if (this.ErrorEvent != null)
							this.ErrorEvent(this, new ErrorEventArgs(errNum, buf.ToString()));
					}

					break;
			}
		}
		#endregion

		#region スキャナ有効化に関しての処理
		/// <summary>
		/// スキャナを有効化することをOSに通知
		/// </summary>
		/// <param name="enable">trueならスキャナを有効、falseを無効化</param>
		/// <returns>trueならば正常終了、falseなら失敗</returns>
		public bool EnableScanner(bool enable)
		{
			// Maps true to 1 and false to 0; a zero return from the native call gives false for
			// either direction.
			if (enable)
			{
				if (USI_EnableScan(1) == 0)
					return false;
			}
			else
			{
				if (USI_EnableScan(0) == 0)
					return false;
			}

			return true;
		}
		#endregion

		#region USI_StartAutoScan : 連続読み取りに関する設定
		// for 1D, 2D only
		/// <summary>
		/// 連続読み取りを開始する処理
		/// </summary>
		/// <param name="interval">1度読みだしてから同じバーコードをチェックする時間（単位はms）し間隔を指定（数値が小さくなればなるほど、リソースを食い、待機時間に重複読み取りされる確率が高くなる）</param>
		/// <returns>trueならば正常終了、falseなら失敗</returns>
		public bool StartAutoScan(uint interval)
		{
			// interval is in milliseconds and is passed unchanged; a nonzero native result counts
			// as success.
			if (USI_StartAutoScan(interval) != 0)
				return true;
			
			return false;
		}
		#endregion

		#region USI_StopAutoScan : 連続読み取りの取りやめに関する設定
		/// <summary>
		/// 連続読み取りを終了する処理
		/// </summary>
		public void StopAutoScan()
		{
			// No result is returned; IsAutoScanning can be used to check the state afterward.
			USI_StopAutoScan();
		}
		#endregion

		#region USI_IsAutoScanning : 連続読み取り中であることをチェックする機能
		/// <summary>
		/// 連続読み取り中であるかをチェックするプロパティ（trueなら連続読み取り中）
		/// </summary>
		public bool IsAutoScanning
		{
			get
			{
				// Queries the native side on every read, with no value cached here.
				if (USI_IsAutoScanning() != 0)
					return true;

				return false;
			}
		}
		#endregion

		#region USI_SetWorkingMode & USI_EnablePromptMessage & USI_EnableErrorMessage
		/// <summary>
		/// 動作モードを設定する処理
		/// </summary>
		/// <param name="mode">動作モードを指定（2D対応バーコードリーダーは、画像などで取り込めるがそれ以外のものは、バーコードモードになる）</param>
		/// <returns>trueならば正常終了、falseなら失敗</returns>
		public bool SetWorkingMode(WorkingMode mode)
		{
			// The enum value goes in as 0 for barcode mode or 1 for image mode.
			if (USI_SetWorkingMode((int)mode) != 0)
				return true;

			return false;
		}

		// for Image Scanner only
		/// <summary>
		/// 取り込んだ画像を保存する処理
		/// </summary>
		/// <param name="fileName">保存したいファイル名（4つだけ対応：BMP ・ JPG ・ JPEG ・ TIFF)</param>
		/// <param name="compressionRatio">圧縮する値（0～9まで指定可能・0（圧縮を何も施さない）～9（圧縮をもっとも施す））</param>
		/// <returns>trueならば正常終了、falseなら失敗</returns>
		public bool SaveImage(string fileName, int compressionRatio)
		{
			// The extension check ignores case, so "SCAN.TIFF" passes while "scan.png" returns
			// false without any native call; a null fileName throws here.
			string lowerName = fileName.ToLowerInvariant();
			if (lowerName.EndsWith(".bmp") ||
				lowerName.EndsWith(".jpg") || lowerName.EndsWith(".jpeg") ||
				lowerName.EndsWith(".tif") || lowerName.EndsWith(".tiff"))
			{
				// compressionRatio is passed unchecked, so range checking is left to the native
				// call.
				if (USI_SaveImageToFile(fileName, compressionRatio) != 0)
					return true;
			}
			return false;
		}

		/// <summary>
		/// メッセージボックスを表示するかどうかの指定を行う処理
		/// </summary>
		public static bool PromptMessage
		{
			set
			{
				// Static and write-only: it changes native state shared by the whole process, and
				// the current value cannot be read back.
				USI_EnablePromptMessage((value)?1:0);
			}
		}
		/// <summary>
		/// エラーメッセージを表示するかどうかの指定を行う処理
		/// </summary>
		public static bool ErrorMessage
		{
			set
			{
				// Same pattern as PromptMessage: true becomes 1 and false becomes 0.
				USI_EnableErrorMessage((value) ? 1 : 0);
			}
		}
		#endregion

		#region Hamsterに専有コマンド送信
		/// <summary>
		/// Hamster設定を更新する処理
		/// </summary>
		/// <param name="cmdID">コマンドID（0xFe0< MSB: 設定コードの最上位字 LSB: 設定コードの最下位字 ）</param>
		/// <param name="setting">設定値</param>
		/// <returns>trueならば正常終了、falseなら失敗</returns>
        /// <remarks>RSコードおよびRS232接続でないと記録できない機能（赤外線通信などで読み取るデバイスでは記録できない）設定可能なバーコードは、USI.datに記載されたものに限定されます</remarks>
		public bool SetHamster(byte cmdID, byte setting)
		{
			// Example: SetHamster(id, 1) sends length 4, the id, opcode 0 (OP_SETNEW), setting 1
			// and a 3000 timeout.
			if (HAM_SendCommand_Set(4, cmdID, (byte)OPCode.OP_SETNEW, setting, hamsterCmdTimeout) != 0)
				return true;

			return false;
		}
		#endregion

		#region 読み取り値記録後の制御文字設定に関しての処理
		/// <summary>
		/// ターミネータを取得する処理
		/// </summary>
		/// <returns>ターミネータ種別</returns>
		public TerminatorType GetTerminator()
		{
			// The native int is cast without checking, so a value outside 0 to 4 gives an enum
			// value with no named member.
			return (TerminatorType) USI_GetTerminator();
		}

		/// <summary>
		/// ターミネータを設定する処理
		/// </summary>
		/// <param name="terminator">ターミネータ種別</param>
		/// <returns>trueならば正常終了、falseなら失敗</returns>
		public bool SetTerminator(TerminatorType terminator)
		{
			// The enum's number is passed straight through; nonzero counts as success.
			if (USI_SetTerminator((int)terminator) != 0)
				return true;

			return false;
		}
		#endregion

		#region スキャナ設定復旧に関しての処理
		/// <summary>
		/// 機器を再起動する処理（スキャナの設定復旧）
		/// </summary>
		/// <returns>trueならば正常終了、falseなら失敗</returns>
		public bool Reset()
		{
			// Same nonzero-means-true mapping as the other wrappers.
			if (USI_Reset() != 0)
				return true;

			return false;
		}
		#endregion

		#region USI_SaveCurrentSettings & USI_SaveSettingsToFile & USI_LoadSettingsFromFile : ファイルのやり取りに関してのコマンド
		/// <summary>
		/// 現状の設定を上書き保存する処理
		/// </summary>
		/// <returns>trueならば正常終了、falseなら失敗</returns>
		public bool SaveCurrentSettings()
		{
			// The same native call runs automatically when the parent form closes.
			if (USI_SaveCurrentSettings() != 0)
				return true;

			return false;
		}

		/// <summary>
		/// 渡されたファイル名で設定を保存する処理
		/// </summary>
		/// <param name="fileName">設定ファイル名（指定しなければ、初期設定で動作）</param>
		/// <returns>trueならば正常終了、falseなら失敗</returns>
		public bool SaveSettingsToFile(string fileName)
		{
			// fileName is passed to the native call unchanged.
			if (USI_SaveSettingsToFile(fileName) != 0)
				return true;

			return false;
		}

		/// <summary>
		/// 渡されたファイル名に記載された設定で動作する処理
		/// </summary>
		/// <param name="fileName">設定ファイル名（指定しなければ、初期設定で動作）</param>
		/// <returns>trueならば正常終了、falseなら失敗</returns>
		public bool LoadSettingsFromFile(string fileName)
		{
			// Equivalent to calling the two-argument overload with formulaOnly set to false.
			if (USI_LoadSettingsFromFile(fileName, 0) != 0)
				return true;

			return false;
		}

		/// <summary>
		/// 渡されたファイル名に記載された設定で動作する処理
		/// </summary>
		/// <param name="fileName">設定ファイル名（指定しなければ、初期設定で動作）</param>
		/// <param name="formulaOnly">trueならば計算式のみ（不使用）</param>
		/// <returns>trueならば正常終了、falseなら失敗</returns>
		public bool LoadSettingsFromFile(string fileName, bool formulaOnly)
		{
			// The bool is turned into 1 or 0 for the native int parameter.
			if (USI_LoadSettingsFromFile(fileName, (formulaOnly) ? 1 : 0) != 0)
				return true;

			return false;
		}
		#endregion

		#region USI_GetGoodReadEcho & USI_SetGoodReadEcho : 読み取りに正常を確認出来る時に動作する処理（好意的なフィードバック）に関してのコマンド
		/// <summary>
		/// 良い読みだし出来た時に動作するフィードバックを取得の処理
		/// </summary>
		/// <param name="soundFileName">サウンドファイル名</param>
		/// <returns>モードType</returns>
		public EchoMode GetGoodReadEcho(out string soundFileName)
		{
			// Holds up to 64 characters of the sound file name; the mode itself comes back as the
			// return value.
			StringBuilder sbSndFn = new StringBuilder(64);
			int mode = USI_GetGoodReadEcho(sbSndFn, (uint)sbSndFn.Capacity);
			soundFileName = sbSndFn.ToString();
			// Cast without checking, as in GetTerminator.
			return (EchoMode)mode;
		}

		/// <summary>
		/// 良い読みだし出来た時に動作するフィードバックを取得の処理
		/// </summary>
		/// <param name="mode">モード値</param>
		/// <param name="soundFileName">サウンドファイル名</param>
		/// <returns>trueならば正常終了、falseなら失敗</returns>
		public bool SetGoodReadEcho(EchoMode mode, string soundFileName)
		{
			if (USI_SetGoodReadEcho((int)mode, soundFileName) != 0)
				return true;

			return false;
		}
		#endregion

		#region TOHKEN製スキャナ専有ロジック
		/// <summary>
		/// 現在の設定値を取得する処理
		/// </summary>
		/// <param name="bcdctl">設定情報記録用BCRCTL構造体の参照変数</param>
		/// <returns>trueならば正常終了、falseなら失敗</returns>
		/// <remarks>呼ばれるタイミングに制約があります</remarks>
		public bool TohkenGetCurrentSettings(ref BCRCTL bcdctl)
		{
			// The struct is filled in place through the reference, so the caller's variable holds
			// the settings afterward.
			if (Tohken_GetCurrentSettings(ref bcdctl) != 0)
				return true;

			return false;
		}

		/// <summary>
		/// 現在の設定値を有効化する処理
		/// </summary>
		/// <param name="bcdctl">設定情報記録用BCRCTL構造体の参照変数</param>
		/// <returns>trueならば正常終了、falseなら失敗</returns>
		/// <remarks>呼ばれるタイミングに制約があります</remarks>
		public bool TohkenApplySettings(ref BCRCTL bcdctl)
		{
			// The caller's struct is sent as it stands, so it usually comes from
			// TohkenGetCurrentSettings and is then edited.
			if (Tohken_ApplySettings(ref bcdctl) != 0)
				return true;

			return false;
		}
		#endregion


		#region ADP製のバーコードスキャナーに関しての設定処理
		/// <summary>
		/// ADP製スキャナに対して、バーコードもしくはOCRの種別に対して個別にスキャナを有効化/無効に指示する処理
		/// </summary>
		/// <param name="code">バーコードもしくはOCRの種別</param>
		/// <param name="enable">reueならば有効化、falseなら無効化</param>
		/// <returns>trueならば正常終了、falseなら失敗</returns>
		public bool ADP_EnableSymbology(int code, bool enable)
		{
			// Unlike the other wrappers here, this one maps a zero native result to true and any
			// other value to false.
			if (ADP_EnableDisableSymbology(code, enable) == 0)
				return true;
			else
				return false;
		}
		#endregion
	}//end of class USI
}//end of namespace
