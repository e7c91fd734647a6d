namespace ClipboardViewer
{
	/// <summary>
	/// Summary description for BitmapHasher.
	/// </summary>
	public sealed class BitmapHasher
	{
		/// <summary>
		/// One entry per byte value, filled once by the static constructor before any use of the
		/// class.
		/// </summary>
		private static readonly uint[] CRCTable;

		//****************************************************************************//
		private BitmapHasher()
		{} //***********************************************************************//
		//****************************************************************************//

		//initialize the CRC lookup table
		//this is used when calculating the CRC value

		//****************************************************************************//
		static BitmapHasher() //**************************************************************//
		//****************************************************************************//
		{
			// 0xEDB88320 is the bit-reversed CRC-32 polynomial, so bits are processed low bit
			// first and shifted right.
			CRCTable = new uint[256]; uint CRCPolynomial = 0xedb88320;

			for(uint i = 0; i < 256; i++)
			{
				uint CRCValue = i;

				for(uint j = 0; j < 8; j++)
				{
					if((CRCValue & 0x00000001) == 0x00000001)
					{
						CRCValue = 
							CRCPolynomial ^ (CRCValue >> 1);
					}
					else
					{
						CRCValue >>= 1;
					}
				}
				// Entry i is the CRC of the single byte i after eight shift steps.
				CRCTable[i] = CRCValue;
			}
		} //***********************************************************************//

		/// <summary>
		/// The CRC-32 of the bitmap's pixels, read row by row as 32-bit ARGB, so two bitmaps with
		/// the same pixels hash alike whatever their format.
		/// </summary>
		public static uint GetBitmapHashValue(System.Drawing.Bitmap bitmap)
		{
			System.Drawing.Rectangle area = new System.Drawing.Rectangle(0, 0, bitmap.Width, bitmap.Height);
			System.Drawing.Imaging.BitmapData data = bitmap.LockBits(area, System.Drawing.Imaging.ImageLockMode.ReadOnly,
				System.Drawing.Imaging.PixelFormat.Format32bppArgb);
			byte[] row = new byte[bitmap.Width * 4];
			uint CRCValue = 0xffffffff;
			try
			{
				for(int y = 0; y < bitmap.Height; y++)
				{
					System.Runtime.InteropServices.Marshal.Copy(new System.IntPtr(data.Scan0.ToInt64() + (long)y * data.Stride), row, 0, row.Length);
					foreach(byte b in row)
						CRCValue = CRCTable[(CRCValue ^ b) & 0xff] ^ (CRCValue >> 8);
				}
			}
			finally
			{
				bitmap.UnlockBits(data);
			}
			return ~CRCValue;
		}
	}
}
