/*
 * Computes a 32-bit CRC over the first nSize bytes of a buffer, using the reflected polynomial
 * 0xEDB88320. It builds each table entry on the fly instead of storing a table. NovatelMessage
 * uses it over all but the last four bytes of a message and compares the result with the CRC read
 * from the stream.
 */
namespace ALRINOR.Zeno.Utilities
{
    internal class CRC32
    {
        const long CRC32_POLYNOMIAL = 0xEDB88320;

        public CRC32()
        {
        }

        /// <summary>
        /// Gives the lookup value for one byte index by running eight reflected shift-and-XOR
        /// steps.
        /// </summary>
        private static ulong ComputeCRCValue(int i)
        {
            ulong r = (ulong)i;
            for (int j = 8; j > 0; j--)
            {
                if ((r & 1) == 1)
                    r = (r >> 1) ^ CRC32_POLYNOMIAL;
                else
                    r >>= 1;
            }

            return r;
        }

        public static ulong ComputeCRCValue(byte[] arrData, int nSize)
        {
            ulong uLookupTableValue;
            ulong uHelpValue;
            // Starts at zero and applies no final inversion, so results match a CRC with those
            // settings, not one that starts at all ones.
            ulong uCRCValue = 0x00000000;

            for (int i = 0; i < nSize; i++)
            {
                uHelpValue = (uCRCValue >> 8) & 0x00FFFFFF;
                uLookupTableValue = ComputeCRCValue(((int)uCRCValue & 0x000000FF) ^ arrData[i]);
                uCRCValue = uHelpValue ^ uLookupTableValue;
            }


            return uCRCValue;
        }
    }
}
