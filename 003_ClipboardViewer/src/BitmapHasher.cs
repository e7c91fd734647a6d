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
	}
}
