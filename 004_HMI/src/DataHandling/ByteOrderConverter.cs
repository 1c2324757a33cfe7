/*
 * Converts numbers to and from byte arrays in a requested wire byte order, including two mixed
 * orders that arrange 16-bit words differently. The Encode methods take the host-order bytes from
 * BitConverter.GetBytes and rearrange them in place. The Decode methods copy four bytes from a
 * buffer, rearrange the copy into host order and read it with BitConverter. Both directions share
 * ReorderBytes, and each of its rearrangements is its own inverse, so the same call serves reading
 * and writing. Encoders report an unsupported order or size by returning null; decoders report it
 * by throwing.
 */
using HMI.Utils;
using System;
using System.Text;

namespace HMI.DataHandling
{
    public static class ByteOrderConverter
    {
        /// <summary>
        /// Reorders bytes in the given array to suit the specified request.  This
        /// takes into account the platform endianness.
        /// </summary>
        /// <param name="b">Bytes to be re-ordered</param>
        /// <param name="byteOrder">Byte order to be met. Use <see cref="ByteOrder"/></param>
        /// <returns>true if the endianness could be adjusted</returns>
        private static bool ReorderBytes(byte[] b, ByteOrder byteOrder)
        {
            // Get platform endianness: true if we're a little-endian machine
            bool isLE = BitConverter.IsLittleEndian;
            // A plain big- or little-endian order that matches the host needs no change, for an
            // array of any length. The two mixed orders never take this exit.
            if ((byteOrder == ByteOrder.LittleEndian && isLE) || (byteOrder == ByteOrder.BigEndian && !isLE))
            {
                // no change required; array type is already correct
                return true;
            }

            // Lengths other than 2, 4 or 8 fail here, so a 3-byte array with a non-host order
            // returns false.
            switch (b.Length)
            {
                // 2-byte word
                case 2:
                    // This point is reached only when a plain order differs from the host, so a
                    // full swap of the two bytes is the answer. The mixed orders have no meaning
                    // for a single word and return false.
                    switch (byteOrder)
                    {
                        case ByteOrder.BigEndian:
                        case ByteOrder.LittleEndian:
                            SwapBytes(b);
                            break;

                        default:
                            return false;
                    }
                    break;

                // 4-byte word
                case 4:
                    {
                        byte w, x, y, z;

                        // When decoding, each case gathers w through z from the most to the least
                        // significant byte as the requested layout stores them. Because each
                        // mapping is its own inverse, the same steps turn host bytes into that
                        // layout when encoding. On a little-endian host, BigEndian turns [A,B,C,D]
                        // into [D,C,B,A], LittleEndianHighWordFirst into [C,D,A,B], and
                        // BigEndianLowWordFirst into [B,A,D,C]. For example, 0x11223344 has host
                        // bytes 44 33 22 11 and goes out as 33 44 11 22 in the last order.
                        switch (byteOrder)
                        {
                            case ByteOrder.BigEndian:
                                w = b[0]; x = b[1]; y = b[2]; z = b[3];
                                break;

                            case ByteOrder.LittleEndian:
                                w = b[3]; x = b[2]; y = b[1]; z = b[0];
                                break;

                            case ByteOrder.LittleEndianHighWordFirst:
                                w = b[1]; x = b[0]; y = b[3]; z = b[2];
                                break;

                            case ByteOrder.BigEndianLowWordFirst:
                                w = b[2]; x = b[3]; y = b[0]; z = b[1];
                                break;

                            default:
                                return false;
                        }

                        // little endian?
                        if (isLE)
                        {
                            // w through z run from most to least significant, so a little-endian
                            // host stores them reversed and a big-endian host stores them as they
                            // are.
                            b[0] = z; b[1] = y; b[2] = x; b[3] = w;
                        }
                        else
                        {
                            b[0] = w; b[1] = x; b[2] = y; b[3] = z;
                        }
                        break;
                    }

                // 8-byte word (double)
                case 8:
                    {
                        byte s, t, u, v, w, x, y, z;

                        // Same scheme with s through z as the eight bytes, most significant first
                        // when decoding. On a little-endian host, BigEndian reverses all eight
                        // bytes. LittleEndianHighWordFirst reverses the order of the four 16-bit
                        // words but keeps the bytes inside each word, giving [G,H,E,F,C,D,A,B]
                        // from [A..H]. BigEndianLowWordFirst swaps the bytes inside each word,
                        // giving [B,A,D,C,F,E,H,G].
                        switch (byteOrder)
                        {
                            case ByteOrder.BigEndian:
                                s = b[0]; t = b[1]; u = b[2]; v = b[3];
                                w = b[4]; x = b[5]; y = b[6]; z = b[7];
                                break;

                            case ByteOrder.LittleEndian:
                                s = b[7]; t = b[6]; u = b[5]; v = b[4];
                                w = b[3]; x = b[2]; y = b[1]; z = b[0];
                                break;

                            case ByteOrder.LittleEndianHighWordFirst:
                                s = b[1]; t = b[0]; u = b[3]; v = b[2];
                                w = b[5]; x = b[4]; y = b[7]; z = b[6];
                                break;

                            case ByteOrder.BigEndianLowWordFirst:
                                s = b[6]; t = b[7]; u = b[4]; v = b[5];
                                w = b[2]; x = b[3]; y = b[0]; z = b[1];
                                break;

                            default:
                                return false;
                        }

                        // little endian?
                        if (isLE)
                        {
                            b[0] = z; b[1] = y; b[2] = x; b[3] = w;
                            b[4] = v; b[5] = u; b[6] = t; b[7] = s;
                        }
                        else
                        {
                            b[0] = s; b[1] = t; b[2] = u; b[3] = v;
                            b[4] = w; b[5] = x; b[6] = y; b[7] = z;
                        }
                        break;
                    }

                default:
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Swaps the bytes in the given array.
        /// </summary>
        /// <param name="data">Array whose bytes should be swapped</param>
        public static void SwapBytes(byte[] data)
        {
            // Swaps each adjacent pair in place: [1,2,3,4] becomes [2,1,4,3]. ReorderBytes uses it
            // for 2-byte values.
            for (int i = 0; i < data.Length; i += 2)
            {
                byte tmp = data[i];
                data[i] = data[i + 1];
                data[i + 1] = tmp;
            }
        }

        /// <summary>
        /// Converts a byte array into an unsigned 32-bit integer, using the specified 
        /// byte order.
        /// </summary>
        /// <param name="b">Bytes to be converted</param>
        /// <param name="byteOrder">Byte order in the bytes</param>
        /// <param name="index">Index into the byte stream where decoding starts (optional; default=0)</param>
        /// <returns>Decoded value</returns>
        public static uint DecodeUint(byte[] b, ByteOrder byteOrder, int index = 0)
        {
            // Only a null buffer is checked here. If fewer than four bytes follow index,
            // Array.Copy throws its own ArgumentException instead.
            if (b == null)
            {
                throw new Exception("Cannot DecodeUInt: end of buffer reached");
            }

            // Works on a copy, so the caller's buffer is never reordered.
            byte[] temp = new byte[4];
            Array.Copy(b, index, temp, 0, 4);

            // Reorder bytes to the given byte oder
            if (ReorderBytes(temp, byteOrder) == false)
            {
                throw new Exception("Cannot DecodeUInt: Invalid ByteOrder specified");
            }

            // temp is now in host order, which BitConverter reads directly.
            return BitConverter.ToUInt32(temp, 0);
        }

        public static byte[] EncodeUint(uint value, ByteOrder byteOrder)
        {
            // GetBytes yields the host's byte order, which ReorderBytes rearranges in place into
            // the requested one.
            byte[] rawValue = BitConverter.GetBytes(value);
            if (ReorderBytes(rawValue, byteOrder) == false)
            {
                // Null rather than an exception tells the caller that the order could not be
                // applied.
                return null;
            }
            return rawValue;
        }

        public static int DecodeInt(byte[] b, ByteOrder byteOrder, int index = 0)
        {
            if (b == null)
            {
                throw new Exception("Cannot DecodeInt: end of buffer reached");
            }

            byte[] temp = new byte[4];
            Array.Copy(b, index, temp, 0, 4);

            // Reorder bytes to the given byte oder
            if (ReorderBytes(temp, byteOrder) == false)
            {
                throw new Exception("Cannot DecodeInt: Invalid ByteOrder specified");
            }

            // Same path as DecodeUint but read as signed: bytes FF FF FF FF in big-endian decode
            // to -1.
            return BitConverter.ToInt32(temp, 0);
        }

        public static byte[] EncodeInt(int value, ByteOrder byteOrder)
        {
            byte[] rawValue = BitConverter.GetBytes(value);
            if (ReorderBytes(rawValue, byteOrder) == false)
            {
                return null;
            }
            return rawValue;
        }

        public static byte[] EncodeFloat(float value, ByteOrder byteOrder)
        {
            byte[] rawValue = BitConverter.GetBytes(value);
            if (ReorderBytes(rawValue, byteOrder) == false)
            {
                return null;
            }
            return rawValue;
        }

        public static byte[] EncodeLong(long value, ByteOrder byteOrder)
        {
            // Eight-byte values take the same ReorderBytes branch as double, so all four mixed and
            // plain orders work here.
            byte[] rawValue = BitConverter.GetBytes(value);
            if (ReorderBytes(rawValue, byteOrder) == false)
            {
                return null;
            }
            return rawValue;
        }

        public static byte[] EncodeUlong(ulong value, ByteOrder byteOrder)
        {
            byte[] rawValue = BitConverter.GetBytes(value);
            if (ReorderBytes(rawValue, byteOrder) == false)
            {
                return null;
            }
            return rawValue;
        }

        public static byte[] EncodeDouble(double value, ByteOrder byteOrder)
        {
            byte[] rawValue = BitConverter.GetBytes(value);
            if (ReorderBytes(rawValue, byteOrder) == false)
            {
                return null;
            }
            return rawValue;
        }

        public static byte[] EncodeShort(short value, ByteOrder byteOrder)
        {
            // Two-byte values support only plain BigEndian and LittleEndian; a mixed order returns
            // null.
            byte[] rawValue = BitConverter.GetBytes(value);
            if (ReorderBytes(rawValue, byteOrder) == false)
            {
                return null;
            }
            return rawValue;
        }

        public static byte[] EncodeUshort(ushort value, ByteOrder byteOrder)
        {
            byte[] rawValue = BitConverter.GetBytes(value);
            if (ReorderBytes(rawValue, byteOrder) == false)
            {
                return null;
            }
            return rawValue;
        }
    }
}
