using System;

namespace USICF
{
	/// <summary>
	/// 進行状況イベント処理のデータを提供するクラス
	/// </summary>
	public class ImageProgressEventArgs : EventArgs
	{
		/// <summary>
		/// 完了率
		/// </summary>
		private int _nPercentage;

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="nPercentage">完了率</param>
		public ImageProgressEventArgs(int nPercentage)
		{
			_nPercentage = nPercentage;
		}

		/// <summary>
		/// 完了率プロパティ
		/// </summary>
		public int Percentage
		{
			get { return _nPercentage; }
		}
	}
}
