/*
 * A fixed 8192-byte circular byte buffer with separate read and write positions, where equal
 * positions mean empty. Bytes are placed through the array from GetBuffer or the indexer, and
 * WriteIndex is then moved past them. Search looks for a pattern between the two positions without
 * consuming anything. ReadData copies out bytes or decodes text, advancing ReadIndex and wrapping
 * at the end of the array.
 */
using System;
using System.Text;

namespace ALRINOR.Zeno.GNSS.Devices
{
    internal class RingBuffer
    {
        public const int SIZE = 8192;

        private byte[] m_arrBuffer = new byte[SIZE];
        private int m_nReadIndex = 0;
        private int m_nWriteIndex = 0;
        private Encoding m_Encoding = Encoding.ASCII;

        public RingBuffer()
        {
        }

        public int Count
        {
            get
            {
                // When the write position has wrapped behind the read position, the count spans
                // the array end. For example, read 8000 and write 100 give 8192 − 8000 + 100 =
                // 292.
                if (m_nReadIndex > m_nWriteIndex)
                    return RingBuffer.SIZE - m_nReadIndex + m_nWriteIndex;
                else
                    return m_nWriteIndex - m_nReadIndex;
            }
        }

        /// <summary>
        /// Returns the internal array itself, so bytes written into it only count once WriteIndex
        /// is moved past them.
        /// </summary>
        public byte[] GetBuffer()
        {
            return m_arrBuffer;
        }

        public byte this[int index]
        {
            get
            {
                // Reads wrap large indexes, so index 8195 reads element 3.
                int i = index;
                if (i >= RingBuffer.SIZE)
                    i %= RingBuffer.SIZE;

                return m_arrBuffer[i];
            }

            set
            {
                m_arrBuffer[index] = value;
            }
        }

        public Encoding Encoding
        {
            get
            {
                return m_Encoding;
            }

            set
            {
                m_Encoding = value;
            }
        }

        public int ReadIndex
        {
            get
            {
                return m_nReadIndex;
            }

            set
            {
                int nIndex = value;
                // Only positions 0 to 8191 are accepted; anything else throws ArgumentException.
                if (nIndex < 0 || nIndex >= RingBuffer.SIZE)
                    throw new ArgumentException();

                m_nReadIndex = nIndex;
            }
        }

        public int WriteIndex
        {
            get
            {
                return m_nWriteIndex;
            }

            set
            {
                int nIndex = value;
                if (nIndex < 0 || nIndex >= RingBuffer.SIZE)
                    throw new ArgumentException();

                m_nWriteIndex = nIndex;
            }
        }

        /// <summary>
        /// Scans from ReadIndex up to WriteIndex, wrapping at the end, and matches the pattern byte
        /// by byte. It returns the position just after a full match, or -1, and leaves ReadIndex
        /// unchanged. For example, with read 0 and buffered "ab$GP", searching "$GP" returns 5.
        /// </summary>
        public int Search(byte[] arrPattern)
        {
            int j = 0;
            int i = m_nReadIndex;
            int len = arrPattern.Length;
            while (i != m_nWriteIndex && j < len)
            {
                if (m_arrBuffer[i] == arrPattern[j])
                {
                    j++;
                }
                else
                {
                    // On a mismatch, matching restarts, and the current byte counts as the first
                    // matched byte if it equals the pattern's first byte.
                    j = (m_arrBuffer[i] == arrPattern[0]) ? 1 : 0;
                }

                i = (i == RingBuffer.SIZE - 1) ? 0 : i + 1;
            }

            if (j != len)
                return -1;

            // This position is one past the match's last byte, so the distance from ReadIndex to
            // it covers everything up to and including the pattern.
            return i;
        }

        public int Search(string strPattern)
        {
            // Null or empty patterns throw. Other strings are converted to bytes with the buffer's
            // Encoding before searching.
            if (strPattern == null || strPattern == "")
                throw new ArgumentException();

            return Search(m_Encoding.GetBytes(strPattern));
        }

        public void ReadData(int nCount, out string strData)
        {
            if (nCount > Count)
                throw new ArgumentOutOfRangeException();

            int nBytesToEnd = RingBuffer.SIZE - m_nReadIndex;
            // The comparison is strict, so a read ending exactly at the array end takes the wrap
            // branch and leaves ReadIndex at 0 instead of 8192.
            if (nCount < nBytesToEnd)
            {
                strData = new string(m_Encoding.GetChars(m_arrBuffer, m_nReadIndex, nCount));
                m_nReadIndex += nCount;
            }
            else
            {
                // For example, read index 8190 and count 5 give 2 bytes to the end and 3 from the
                // start, and ReadIndex becomes 3.
                int nBytesFromStart = nCount - nBytesToEnd;
                // ASCII maps one byte to one character, so the two halves can be decoded
                // separately and joined.
                if (m_Encoding == Encoding.ASCII)
                {
                    strData = new string(m_Encoding.GetChars(m_arrBuffer, m_nReadIndex, nBytesToEnd));
                    strData += new string(m_Encoding.GetChars(m_arrBuffer, 0, nBytesFromStart));
                }
                else
                {
                    throw new Exception("Not implemented yet!");
                }

                m_nReadIndex = nBytesFromStart;
            }
        }

        public void ReadData(byte[] arrBuffer, int nIndex, int nCount)
        {
            if (nCount > Count)
                throw new ArgumentOutOfRangeException();

            int nBytesToEnd = RingBuffer.SIZE - m_nReadIndex;
            if (nCount < nBytesToEnd)
            {
                Array.Copy(m_arrBuffer, m_nReadIndex, arrBuffer, nIndex, nCount);
                m_nReadIndex += nCount;
            }
            else
            {
                // The tail of the array is copied first, then the head goes right after it in the
                // target, keeping the bytes in order.
                int nBytesFromStart = nCount - nBytesToEnd;
                Array.Copy(m_arrBuffer, m_nReadIndex, arrBuffer, nIndex, nBytesToEnd);
                Array.Copy(m_arrBuffer, 0, arrBuffer, nIndex + nBytesToEnd, nBytesFromStart);
                m_nReadIndex = nBytesFromStart;
            }
        }

        public void WriteData(byte[] arrBuffer, int nIndex, int nCount)
        {
            throw new Exception("Not implemented yet!");
        }
    }
}
