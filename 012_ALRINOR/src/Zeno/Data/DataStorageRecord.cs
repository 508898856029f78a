/*
 * Reads and writes fixed-layout binary records on a stream through protected helpers that derived
 * record types call from their Save and Load overrides. A derived class sets m_stm, and m_lOfs to
 * the record's start, before any helper runs; each helper then works at the stream's current
 * position. Numbers are copied byte for byte in the machine's native byte order, and strings
 * occupy fixed-width, zero-padded fields. Numeric reads share one 8-byte scratch buffer per
 * instance.
 */
using System;
using System.IO;
using System.Text;

namespace ALRINOR.Zeno.Data
{
    /// <summary>
    /// Base class for binary records that are written to or read from a stream
    /// </summary>
    /// <typeparam name="T">Type of the record type identifier</typeparam>
    abstract class DataStorageRecord<T>
    {
        #region Protected members
        /// <summary>
        /// Stream position where the current record starts; Seek adds it to every offset.
        /// </summary>
        protected long m_lOfs;
        /// <summary>
        /// Stream used by every read and write helper; it must be assigned before any helper is
        /// called.
        /// </summary>
        protected Stream m_stm;
        #endregion

        #region Abstract members
        /// <summary>
        /// The type of the record
        /// </summary>
        public abstract T Type
        {
            get;
        }
        /// <summary>
        /// Save the record to the given stream
        /// </summary>
        /// <param name="stm">Stream to save the record to</param>
        public abstract void Save(Stream stm);
        /// <summary>
        /// Loads the record from the given stream
        /// </summary>
        /// <param name="stm">Stream to load the record from</param>
        public abstract void Load(Stream stm);
        #endregion

        #region Positioning
        /// <summary>
        /// Seek relative to the start of the record
        /// </summary>
        protected void Seek(long offset, SeekOrigin loc)
        {
            // m_lOfs is added whatever origin is given, so only SeekOrigin.Begin yields a position
            // relative to the record start.
            m_stm.Seek(m_lOfs + offset, loc);
        }
        #endregion

        #region Read helpers
        protected void Read(out byte val)
        {
            Read(1);
            val = m_byBuf[0];
        }
        /// <summary>
        /// Fills the scratch buffer and reinterprets its first bytes in native byte order; on a
        /// little-endian machine bytes 0x34 0x12 give 0x1234. The wider overloads below work the
        /// same way.
        /// </summary>
        protected unsafe void Read(out short val)
        {
            Read(2);
            fixed (byte* pby = m_byBuf)
                val = *(short*)pby;
        }
        protected unsafe void Read(out ushort val)
        {
            Read(2);
            fixed (byte* pby = m_byBuf)
                val = *(ushort*)pby;
        }
        protected unsafe void Read(out int val)
        {
            Read(4);
            fixed (byte* pby = m_byBuf)
                val = *(int*)pby;
        }
        protected unsafe void Read(out uint val)
        {
            Read(4);
            fixed (byte* pby = m_byBuf)
                val = *(uint*)pby;
        }
        protected unsafe void Read(out float val)
        {
            Read(4);
            fixed (byte* pby = m_byBuf)
                val = *(float*)pby;
        }
        protected unsafe void Read(out double val)
        {
            Read(8);
            fixed (byte* pby = m_byBuf)
                val = *(double*)pby;
        }
        /// <summary>
        /// size counts characters; only the Encoding.Unicode instance doubles it to bytes. With
        /// Unicode and size 2, the bytes 41 00 00 00 stop the scan at nLen 4 and decode 2 bytes,
        /// giving "A". If no terminator is found, nLen reaches size and the last nTerminatorLen
        /// bytes are still left out.
        /// </summary>
        protected void Read(out string val, int size, Encoding ec)
        {
            if (ec == Encoding.Unicode)
                size *= 2;

            byte[] byBuffer = new byte[size];
            for (int nIndex = 0; nIndex < size; nIndex++)
                byBuffer[nIndex] = 0;

            Read(byBuffer, 0, size);

            // An ASCIIEncoding field ends at one zero byte. Any other encoding needs two zero
            // bytes forming one whole character.
            int nTerminatorLen = (ec.GetType() == typeof(ASCIIEncoding)) ? 1 : 2;
            int nLen = 0;
            int nZeros = 0;
            while (nLen < size && nZeros != nTerminatorLen)
            {
                // A zero at an even index starts a new count and a zero at an odd index extends
                // it, so a 00 00 pair that straddles two characters is not taken as a terminator.
                nZeros = (byBuffer[nLen] == 0) ? ((nLen % nTerminatorLen == 0) ? 1 : nZeros + 1) : 0;
                nLen++;
            }

            // A field that starts with its terminator gives an empty string.
            val = (nLen > nTerminatorLen) ? ec.GetString(byBuffer, 0, nLen - nTerminatorLen) : "";
        }
        /// <summary>
        /// One Stream.Read call must return all nCount bytes; a shorter read, as at end of stream,
        /// throws EndOfStreamException.
        /// </summary>
        protected void Read(byte[] byBuffer, int nOffset, int nCount)
        {
            if (nCount != m_stm.Read(byBuffer, nOffset, nCount))
                throw new EndOfStreamException();
        }
        #endregion

        #region Write helpers
        /// <summary>
        /// Each numeric overload passes its value's address and size, so the bytes go out in native
        /// order, one WriteByte call each.
        /// </summary>
        protected unsafe void Write(byte val)
        {
            Write(&val, 1);
        }
        protected unsafe void Write(short val)
        {
            Write((byte*)&val, 2);
        }
        protected unsafe void Write(ushort val)
        {
            Write((byte*)&val, 2);
        }
        protected unsafe void Write(int val)
        {
            Write((byte*)&val, 4);
        }
        protected unsafe void Write(uint val)
        {
            Write((byte*)&val, 4);
        }
        protected unsafe void Write(float val)
        {
            Write((byte*)&val, 4);
        }
        protected unsafe void Write(double val)
        {
            Write((byte*)&val, 8);
        }
        protected void Write(byte[] byBuffer, int nOffset, int nCount)
        {
            m_stm.Write(byBuffer, nOffset, nCount);
        }
        /// <summary>
        /// The length check counts characters before the Unicode doubling, so a 5-character Unicode
        /// field takes 10 bytes. A null or empty value writes size zero bytes. After copying, the
        /// last byte (for Unicode the last two) is set to zero, so a value that fills the whole
        /// field loses its final character.
        /// </summary>
        protected void Write(string val, int size, Encoding ec)
        {
            if (val != null && val.Length > size)
                throw new OverflowException();

            if (ec == Encoding.Unicode)
                size *= 2;

            byte[] byBuffer = new byte[size];
            byBuffer.Initialize();

            if (val != null && val.Length > 0)
            {
                // The string's UTF-16 bytes are converted to the target encoding and copied from
                // the field start; the rest of the field stays zero.
                byte[] byConverted = Encoding.Convert(Encoding.Unicode, ec, Encoding.Unicode.GetBytes(val));
                byConverted.CopyTo(byBuffer, 0);
                byBuffer[size - 1] = 0;
                if (ec == Encoding.Unicode)
                    byBuffer[size - 2] = 0;
            }

            m_stm.Write(byBuffer, 0, size);
        }
        #endregion

        #region Private helpers
        /// <summary>
        /// Same all-or-nothing rule as the public buffer read, into the shared scratch buffer.
        /// </summary>
        private void Read(int nBytesToRead)
        {
            if (nBytesToRead != m_stm.Read(m_byBuf, 0, nBytesToRead))
                throw new EndOfStreamException();
        }
        private unsafe void Write(byte* pby, int nBytesToWrite)
        {
            for (int nIndex = 0; nIndex < nBytesToWrite; nIndex++)
                m_stm.WriteByte(pby[nIndex]);
        }

        /// <summary>
        /// Eight bytes fit the widest value read, a double.
        /// </summary>
        private byte[] m_byBuf = new byte[8];
        #endregion
    }
}
