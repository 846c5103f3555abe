using System;

namespace USICF
{
	public class ErrorEventArgs : EventArgs
	{
		//エラーコード
		private uint errNum;
		//エラー文字列
		private string description;

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="errNum"></param>
		/// <param name="description"></param>
		public ErrorEventArgs(uint errNum, string description)
		{
			this.errNum = errNum;
			this.description = description;
		}

		/// <summary>
		/// エラー文字列プロパティ
		/// </summary>
		public string ErrorInfo
		{
			get { return this.description; }
		}

		/// <summary>
		/// エラーコードプロパティ
		/// </summary>
		public uint ErrorCode
		{
			get { return this.errNum; }
		}
	}//end of class ErrorEventArgs
}
