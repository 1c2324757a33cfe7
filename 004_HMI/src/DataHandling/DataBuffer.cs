/*
 * A byte array with a cursor, used to encode and decode numbers in a chosen byte order. Position
 * is the cursor, EndPosition is the furthest point the cursor has reached, and Mark and Reset save
 * and restore the cursor. Encode methods turn a value into bytes with BitConverter, reorder them
 * into wire order with ReorderBytes and write them at the cursor. Decode methods read bytes at the
 * cursor, reorder them into machine order and convert them. Both kinds advance the cursor, so
 * calls must follow the field order of the data.
 */
using System;

namespace HMI.DataHandling
{
    /// <summary>
    /// LittleEndianLowWordFirst shares the value 2 with LittleEndian, and BigEndianHighWordFirst
    /// shares 1 with BigEndian, so each pair is a single value to every switch. Only the four
    /// distinct values 1 to 4 lead to different byte layouts.
    /// </summary>
    public enum ByteOrder
    {
        BigEndian = 1,
        LittleEndian = 2,
        BigEndianLowWordFirst = 3,
        LittleEndianLowWordFirst = 2,
        BigEndianHighWordFirst = 1,
        LittleEndianHighWordFirst = 4
    }

    public class DataBuffer
    {
        public int Position
        {
            get { return (this.position); }
        }

        public int EndPosition
        {
            get { return (this.endPosition); }
        }

        /// <summary>
        /// Counts the room after EndPosition, not after Position. The Encode methods check this
        /// count before they write at Position.
        /// </summary>
        public int RemainingBytes
        {
            get { return (this.buffer.Length - this.endPosition); }
        }

        public byte[] Buffer
        { 
            get { return (this.buffer); }
        }

        /// <summary>
        /// Starts with the cursor, end and mark at 0 over a zeroed array of initialSize bytes.
        /// </summary>
        public DataBuffer(int initialSize)
        {
            this.position = 0;
            this.endPosition = 0;
            this.markPosition = 0;
            this.buffer = new byte[initialSize];
        }

        /// <summary>
        /// Uses the given array itself as storage, with the cursor and end at 0, so the bytes
        /// already in it can be decoded straight away.
        /// </summary>
        public DataBuffer(byte[] initialBuffer)
        {
            this.position = 0;
            this.endPosition = 0;
            this.markPosition = 0;
            this.buffer = initialBuffer;
        }

        public void Rewind()
        {
            this.position = 0;
        }

        public void Mark()
        {
            this.markPosition = this.position;
        }

        /// <summary>
        /// Returns to the mark and sets the mark back to 0, so a second Reset without a new Mark
        /// rewinds to the start.
        /// </summary>
        public void Reset()
        {
            this.position = this.markPosition;
            this.markPosition = 0;
        }

        /// <summary>
        /// Zeros every byte as well as all three positions.
        /// </summary>
        public void Clear()
        {
            this.position = 0;
            this.endPosition = 0;
            this.markPosition = 0;
            Array.Clear(this.buffer, 0, this.buffer.Length);
        }

        /// <summary>
        /// Moves the cursor back to the mark and sets EndPosition to 0, but leaves the bytes in
        /// place.
        /// </summary>
        public void ExternalReadComplete()
        {
            this.Reset();
            this.endPosition = 0;
        }

        /// <summary>
        /// Full means EndPosition has reached the end of the array; Position may still be lower.
        /// </summary>
        public bool IsFull()
        {
            return this.endPosition >= this.buffer.Length;
        }

        /// <summary>
        /// Writing when Position equals the array length throws IndexOutOfRangeException, because
        /// the write happens before Advance.
        /// </summary>
        public void SetByte(byte b)
        {
            this.buffer[this.position] = b;
            this.Advance(1);
        }

        public void SetBytes(byte[] b)
        {
            // ConstrainedCopy throws if b does not fit between Position and the end of the array,
            // and then nothing is written.
            Array.ConstrainedCopy(b, 0, this.buffer, this.position, b.Length);
            this.Advance(b.Length);
        }

        public byte GetByte()
        {
            byte b = this.buffer[this.position];
            this.Advance(1);
            return b;
        }

        public byte[] GetBytes(int count)
        {
            byte[] returnArray = new byte[count];
            // The bound is the array length, not EndPosition. When the bytes would pass it, null
            // is returned and the cursor stays where it is.
            if ((this.position + count) <= this.buffer.Length)
            {
                Array.ConstrainedCopy(this.buffer, this.position, returnArray, 0, count);
                this.Advance(count);
                return returnArray;
            }
            else
            {
                return(null);
            }
        }

        public void CopyBytes(int count, byte[] b, int offset)
        {
            // Copies nothing and leaves the cursor alone when count bytes would pass the end of
            // the array.
            if ((this.position + count) <= this.buffer.Length)
            {
                Array.ConstrainedCopy(this.buffer, this.position, b, offset, count);
                this.Advance(count);
            }
        }

        /// <summary>
        /// Clamps the cursor at the array length instead of failing, and raises EndPosition to the
        /// cursor. EndPosition therefore only grows until Clear or ExternalReadComplete resets it.
        /// </summary>
        public void Advance(int numBytes)
        {
            if ((this.position + numBytes) <= this.buffer.Length)
            {
                this.position += numBytes;
            }
            else
            {
                this.position = this.buffer.Length;
            }
            if (this.endPosition < this.position)
            {
                this.endPosition = this.position;
            }
        }

        /// <summary>
        /// Converts b in place between machine order and the given wire order. One mapping serves
        /// both encode and decode, because applying it twice restores the original bytes. Returns
        /// false for any length other than 2, 4 or 8, and for any order its switch does not handle.
        /// </summary>
        protected bool ReorderBytes(byte[] b, ByteOrder byteOrder)
        {
            bool onLittleEndianMachine = BitConverter.IsLittleEndian;
            // Only plain LittleEndian on a little-endian machine, or BigEndian on a big-endian
            // machine, skips the work. The word-swapped orders 3 and 4 are always reordered.
            if (((byteOrder == ByteOrder.LittleEndian) && onLittleEndianMachine)
                    ||
                    ((byteOrder == ByteOrder.BigEndian) && !onLittleEndianMachine))
            {
                //ByteOrder and machine architecture are the same. No byte swapping is required
                return (true);
            }

            //ByteOrder and machine architecture are different. We need to byte swap the data bytes.
            if (b.Length == 2)
            {                
                // Two-byte data only knows plain big and little endian: a differing order is a
                // single swap, and the word-order values 3 and 4 return false.
                switch (byteOrder)
                {
                    case ByteOrder.LittleEndian:
                    case ByteOrder.BigEndian:
                        {
                            byte temp = b[1];
                            b[1] = b[0];
                            b[0] = temp;
                            return (true);
                        }
                    default:
                        {
                            return (false);
                        }
                }

            }
            else if (b.Length == 4)
            {
                //Reorder bytes to preserve byte, word, or double word endianess
                byte byte3 = 0;
                byte byte2 = 0;
                byte byte1 = 0;
                byte byte0 = 0;

                // Each case loads byte3 as the most significant byte down to byte0 as the least
                // significant. For 0x12345678 the wire bytes are 12 34 56 78 for BigEndian, 34 12
                // 78 56 for LittleEndianHighWordFirst and 56 78 12 34 for BigEndianLowWordFirst.
                switch (byteOrder)
                {
                    case ByteOrder.LittleEndian:
                        {
                            byte3 = b[3];
                            byte2 = b[2];
                            byte1 = b[1];
                            byte0 = b[0];
                            break;
                        }
                    case ByteOrder.BigEndian:
                        {
                            byte3 = b[0];
                            byte2 = b[1];
                            byte1 = b[2];
                            byte0 = b[3];
                            break;
                        }
                    case ByteOrder.LittleEndianHighWordFirst:
                        {
                            byte3 = b[1];
                            byte2 = b[0];
                            byte1 = b[3];
                            byte0 = b[2];
                            break;
                        }
                    case ByteOrder.BigEndianLowWordFirst:
                        {
                            byte3 = b[2];
                            byte2 = b[3];
                            byte1 = b[0];
                            byte0 = b[1];
                            break;
                        }
                    default:
                        {
                            return (false);
                        }
                }

                // The bytes are laid down in machine order, least significant first on a
                // little-endian machine, ready for BitConverter.
                if (onLittleEndianMachine)
                {
                    b[0] = byte0;
                    b[1] = byte1;
                    b[2] = byte2;
                    b[3] = byte3;
                }
                else
                {
                    b[0] = byte3;
                    b[1] = byte2;
                    b[2] = byte1; 
                    b[3] = byte0;
                }
                return (true);
            }
            else if (b.Length == 8)
            {
                //Reorder bytes to preserve byte, word, or double word endianess
                byte byte7 = 0;
                byte byte6 = 0;
                byte byte5 = 0;
                byte byte4 = 0;
                byte byte3 = 0;
                byte byte2 = 0;
                byte byte1 = 0;
                byte byte0 = 0;

                // Same scheme with four 16-bit words. LittleEndianHighWordFirst holds byte-swapped
                // words with the high word first, and BigEndianLowWordFirst holds big-endian words
                // with the low word first.
                switch (byteOrder)
                {
                    case ByteOrder.LittleEndian:
                        {
                            byte7 = b[7];
                            byte6 = b[6];
                            byte5 = b[5];
                            byte4 = b[4];
                            byte3 = b[3];
                            byte2 = b[2];
                            byte1 = b[1];
                            byte0 = b[0];
                            break;
                        }
                    case ByteOrder.BigEndian:
                        {
                            byte7 = b[0];
                            byte6 = b[1];
                            byte5 = b[2];
                            byte4 = b[3];
                            byte3 = b[4];
                            byte2 = b[5];
                            byte1 = b[6];
                            byte0 = b[7];
                            break;
                        }
                    case ByteOrder.LittleEndianHighWordFirst:
                        {
                            byte7 = b[1];
                            byte6 = b[0];
                            byte5 = b[3];
                            byte4 = b[2];
                            byte3 = b[5];
                            byte2 = b[4];
                            byte1 = b[7];
                            byte0 = b[6];
                            break;
                        }
                    case ByteOrder.BigEndianLowWordFirst:
                        {
                            byte7 = b[6];
                            byte6 = b[7];
                            byte5 = b[4];
                            byte4 = b[5];
                            byte3 = b[2];
                            byte2 = b[3];
                            byte1 = b[0];
                            byte0 = b[1];
                            break;
                        }
                    default:
                        {
                            return (false);
                        }
                }

                if (onLittleEndianMachine)
                {
                    b[0] = byte0;
                    b[1] = byte1;
                    b[2] = byte2;
                    b[3] = byte3;
                    b[4] = byte4;
                    b[5] = byte5;
                    b[6] = byte6;
                    b[7] = byte7;
                }
                else
                {
                    b[0] = byte7;
                    b[1] = byte6;
                    b[2] = byte5;
                    b[3] = byte4;
                    b[4] = byte3;
                    b[5] = byte2;
                    b[6] = byte1;
                    b[7] = byte0;
                }
                return (true);
            }
            else
            {
                return (false);
            }
        }

        public uint DecodeUint(ByteOrder byteOrder)
        {
            // GetBytes returns null when fewer than 4 bytes remain before the end of the array. If
            // the order check then fails, the cursor has already moved past the 4 bytes.
            byte[] b = this.GetBytes(4);
            if (b == null)
            {
                throw (new Exception("Cannot DecodeUInt: end of buffer reached"));
            }
            if (!this.ReorderBytes(b, byteOrder))
            {
                throw (new Exception("Cannot DecodeUInt: Invalid ByteOrder specified"));
            }
            // The bytes are now in machine order, and BitConverter reads them from index 0.
            return (BitConverter.ToUInt32(b, 0));
        }

        public bool EncodeUint(uint value, ByteOrder byteOrder)
        {
            // Fails before writing when fewer than 4 bytes are left after EndPosition. A false
            // return from ReorderBytes also leaves the buffer untouched.
            if (this.RemainingBytes < 4)
            {
                return (false);
            }
            byte[] b = BitConverter.GetBytes(value);
            if (!this.ReorderBytes(b, byteOrder))
            {
                return (false);
            }
            this.SetBytes(b);
            return (true);
        }

        public int DecodeInt(ByteOrder byteOrder)
        {
            byte[] b = this.GetBytes(4);
            if (b == null)
            {
                throw (new Exception("Cannot DecodeInt: end of buffer reached"));
            }
            if (!this.ReorderBytes(b, byteOrder))
            {
                throw (new Exception("Cannot DecodeInt: Invalid ByteOrder specified"));
            }
            return (BitConverter.ToInt32(b, 0));
        }

        public bool EncodeInt(int value, ByteOrder byteOrder)
        {
            if (this.RemainingBytes < 4)
            {
                return (false);
            }
            byte[] b = BitConverter.GetBytes(value);
            if (!this.ReorderBytes(b, byteOrder))
            {
                return (false);
            }
            this.SetBytes(b);
            return (true);
        }

        public float DecodeFloat(ByteOrder byteOrder)
        {
            byte[] b = this.GetBytes(4);
            if (b == null)
            {
                throw (new Exception("Cannot DecodeFloat: end of buffer reached"));
            }
            if (!this.ReorderBytes(b, byteOrder))
            {
                throw (new Exception("Cannot DecodeFloat: Invalid ByteOrder specified"));
            }
            // The same four bytes as DecodeUint, read back as an IEEE single.
            return (BitConverter.ToSingle(b, 0));
        }

        public bool EncodeFloat(float value, ByteOrder byteOrder)
        {
            if (this.RemainingBytes < 4)
            {
                return (false);
            }
            byte[] b = BitConverter.GetBytes(value);
            if (!this.ReorderBytes(b, byteOrder))
            {
                return (false);
            }
            this.SetBytes(b);
            return (true);
        }

        public long DecodeLong(ByteOrder byteOrder)
        {
            byte[] b = this.GetBytes(8);
            if (b == null)
            {
                throw (new Exception("Cannot DecodeLong: end of buffer reached"));
            }
            if (!this.ReorderBytes(b, byteOrder))
            {
                throw (new Exception("Cannot DecodeLong: Invalid ByteOrder specified"));
            }
            return (BitConverter.ToInt64(b, 0));
        }

        public bool EncodeLong(long value, ByteOrder byteOrder)
        {
            if (this.RemainingBytes < 8)
            {
                return (false);
            }
            byte[] b = BitConverter.GetBytes(value);
            if (!this.ReorderBytes(b, byteOrder))
            {
                return (false);
            }
            this.SetBytes(b);
            return (true);
        }

        public ulong DecodeUlong(ByteOrder byteOrder)
        {
            byte[] b = this.GetBytes(8);
            if (b == null)
            {
                throw (new Exception("Cannot DecodeUlong: end of buffer reached"));
            }
            if (!this.ReorderBytes(b, byteOrder))
            {
                throw (new Exception("Cannot DecodeUlong: Invalid ByteOrder specified"));
            }
            return (BitConverter.ToUInt64(b, 0));
        }

        public bool EncodeUlong(ulong value, ByteOrder byteOrder)
        {
            if (this.RemainingBytes < 8)
            {
                return (false);
            }
            byte[] b = BitConverter.GetBytes(value);
            if (!this.ReorderBytes(b, byteOrder))
            {
                return (false);
            }
            this.SetBytes(b);
            return (true);
        }

        public double DecodeDouble(ByteOrder byteOrder)
        {
            // Eight bytes read as in DecodeLong and then reinterpreted as an IEEE double.
            byte[] b = this.GetBytes(8);
            if (b == null)
            {
                throw (new Exception("Cannot DecodeDouble: end of buffer reached"));
            }
            if (!this.ReorderBytes(b, byteOrder))
            {
                throw (new Exception("Cannot DecodeUlong: Invalid ByteOrder specified"));
            }
            return (BitConverter.ToDouble(b, 0));
        }

        public bool EncodeDouble(double value, ByteOrder byteOrder)
        {
            if (this.RemainingBytes < 8)
            {
                return (false);
            }
            byte[] b = BitConverter.GetBytes(value);
            if (!this.ReorderBytes(b, byteOrder))
            {
                return (false);
            }
            this.SetBytes(b);
            return (true);
        }

        public Int16 DecodeShort(ByteOrder byteOrder)
        {
            byte[] b = this.GetBytes(2);
            if (b == null)
            {
                throw (new Exception("Cannot DecodeShort: end of buffer reached"));
            }
            // Built with shifts instead of ReorderBytes, so it behaves the same on any machine:
            // big-endian bytes 12 34 give 0x1234, which is 4660. Value 1 also matches
            // BigEndianHighWordFirst and value 2 matches LittleEndianLowWordFirst. Values 3 and 4
            // throw, after the cursor has already moved.
            switch (byteOrder)
            {
                case ByteOrder.BigEndian:
                    {
                        return ((Int16)((b[0] << 8) | b[1]));
                    }
                case ByteOrder.LittleEndian:
                    {
                        return ((Int16)((b[1] << 8) | b[0]));
                    }
                default:
                    {
                        throw (new Exception("Cannot DecodeShort: Invalid ByteOrder specified"));
                    }
            }
        }

        public bool EncodeShort(Int16 value, ByteOrder byteOrder)
        {
            if (this.RemainingBytes < 2)
            {
                return (false);
            }
            // A short still goes through ReorderBytes, which accepts only orders 1 and 2 for two
            // bytes.
            byte[] b = BitConverter.GetBytes(value);
            if (!this.ReorderBytes(b, byteOrder))
            {
                return (false);
            }
            this.SetBytes(b);
            return (true);
        }

        public UInt16 DecodeUshort(ByteOrder byteOrder)
        {
            byte[] b = this.GetBytes(2);
            if (b == null)
            {
                throw (new Exception("Cannot DecodeUshort: end of buffer reached"));
            }
            switch (byteOrder)
            {
                case ByteOrder.BigEndian:
                    {
                        return ((UInt16)((b[0] << 8) | b[1]));
                    }
                case ByteOrder.LittleEndian:
                    {
                        return ((UInt16)((b[1] << 8) | b[0]));
                    }
                default:
                    {
                        throw (new Exception("Cannot DecodeUshort: Invalid ByteOrder specified"));
                    }
            }
        }

        public bool EncodeUshort(UInt16 value, ByteOrder byteOrder)
        {
            if (this.RemainingBytes < 2)
            {
                return (false);
            }
            byte[] b = BitConverter.GetBytes(value);
            if (!this.ReorderBytes(b, byteOrder))
            {
                return(false);
            }
            this.SetBytes(b);
            return(true);
        }

        public DateTime DecodeUnixTimestamp(ByteOrder byteOrder)
        {
            // Four bytes holding seconds since the Unix epoch, read as unsigned and widened to
            // long. The tick product below, at most about 4.3e16, stays within range.
            long utcSeconds = this.DecodeUint(byteOrder);

            // Zero means no time and gives default(DateTime), not the epoch.
            if (utcSeconds == 0)
            {
                return(new DateTime());
            }

            // A TimeSpan tick is 100 ns, so the seconds are multiplied by 10,000,000. For example,
            // 86400 gives one day after the epoch.
            return(this.UTCBaseTime.Add(new TimeSpan(utcSeconds * 10000000)));
        }

        public bool EncodeUnixTimestamp(DateTime value, ByteOrder byteOrder)
        {
            // The cast cuts off any fraction of a second.
            uint utcSeconds = (uint)(value - UTCBaseTime).TotalSeconds;
            return(this.EncodeUint(utcSeconds, byteOrder));
        }

        private byte[] buffer;
        /// <summary>
        /// position is the cursor, endPosition the furthest point the cursor has reached, and
        /// markPosition the spot saved by Mark.
        /// </summary>
        private int position;
        private int endPosition;
        private int markPosition;

        /// <summary>
        /// The Unix epoch in UTC, the base for both timestamp methods.
        /// </summary>
        private DateTime UTCBaseTime = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
    }

    /// <summary>
    /// The enums below name data types and string, number and sign formats. None of them is read
    /// inside DataBuffer.
    /// </summary>
    public enum DataType
    {
        BOOL,
        Integer,
        INT,
        UINT,
        DINT,
        UDINT,
        REAL,
        STRING
    }

    public enum StringFormat
    {
        ASCII,
        UTF8,
        UTF16,
        Shift_JIS,
    }

    public enum DataFormat
    {
        Binary,
        BCD
    }

    public enum SignFormat
    {
        TwosComplement,
        MSB,
        Unsigned
    }
}
