using Microsoft.WindowsCE.Forms;

namespace USICF
{
	/// <summary>
	/// ウィンドウメッセージ コールバー クラスの定義
	/// </summary>
	internal class Callback : MessageWindow
	{
		/// <summary>
		/// WndProc用
		/// </summary>
		public const int WM_USER = 0x0400;
		public const int WM_USI = WM_USER + 0x01;
		private USIClass container = null;

		/// <summary>
		/// コンストラクタ
		/// </summary>
		/// <param name="container"></param>
		public Callback(USIClass container)
		{
			this.container = container;
		}

		/// <summary>
		/// コールバック関数
		/// </summary>
		protected override void WndProc(ref Message m)
		{
			switch (m.Msg)
			{
				case WM_USI:
					this.container.OnUSI(m.WParam, m.LParam);

					break;
			}

			base.WndProc(ref m);
		}
	}//end of class Callback
}
