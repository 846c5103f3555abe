using System;

namespace USICF
{
	/// <summary>
	/// バーコードデータが利用可能であることを通知するためにUSIにより返却されるデータを提供するクラス定義
	/// </summary>
	public class USIEventArgs : EventArgs
	{
		private string barcodeData;// バーコードデータ
		private string barcodeName;// バーコード名
		private uint barcodeType;// バーコード種別
		private uint barcodeLength;// バーコード長

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="sBarcodeData">Barcode data retrieved from a bar code reader</param>
		/// <param name="sBarcodeName">Barcode name retrieved from a bar code reader</param>
		/// <param name="nBarcodeType">Barcode type retrieved from bar a code reader</param>
		public USIEventArgs(string sBarcodeData, uint nBarcodeType, string sBarcodeName)
		{
			this.barcodeData = sBarcodeData;
			this.barcodeType = nBarcodeType;
			this.barcodeName = sBarcodeName;
			this.barcodeLength = (uint) this.barcodeData.Length;
		}

		/// <summary>
		/// Retrieved barcode data
		/// </summary>
		public string BarcodeData { get { return this.barcodeData; } }

		/// <summary>
		/// Retrieved barcode type
		/// </summary>
		public uint BarcodeType { get { return this.barcodeType; } }

		/// <summary>
		/// Retrieved barcode name
		/// </summary>
		public string BarcodeName { get { return this.barcodeName; } }

		/// <summary>
		/// Retrieved barcode data length
		/// </summary>
		public uint BarcodeLength { get { return this.barcodeLength; } }
	}//end of class USIEventArgs
}
