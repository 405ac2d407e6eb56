/*
 * Converts between bytes and standard Base64 text using lookup tables built once in the
 * constructor: _encChar maps each 6-bit value to a character, and _decByte maps each byte value
 * back, using NONE for invalid bytes and PADDING for '='. Encoding packs three bytes into a 24-bit
 * number and emits four characters, padding the tail with '='. Decoding removes line breaks and
 * outer whitespace, turns each group of four characters back into three bytes and handles the
 * final group separately to respect padding; bad input sets detectedError, but whatever could be
 * decoded is still returned. The string overloads only wrap the byte methods with a text encoding.
 */
using System;
using System.Text;
using System.IO;

namespace Telsano.ExEncoding
{
    public class AwBase64
    {
        /// <summary>
        /// Indexed by a 6-bit value from 0 to 63; filled by setupDataForEncode.
        /// </summary>
        private char[] _encChar = new char[64];
        /// <summary>
        /// Indexed by any byte value from 0 to 255; entries below 64 are valid digits, and
        /// everything else is NONE or PADDING, which is why decoding tests each value against 64.
        /// </summary>
        private byte[] _decByte = new byte[256];

        /// <summary>
        /// Both markers are above 63, so one range check rejects invalid characters and a misplaced
        /// '=' alike.
        /// </summary>
        private const byte NONE    = (byte)255;
        private const byte PADDING = (byte)254;

        //-- Base64テーブルの作成 -----
        public AwBase64()
        {
            // Both tables must be filled before any encode or decode call reads them.
            setupDataForEncode();
            setupDataForDecode();
        }

        //---- byte型配列をBase64文字列にencode ----
        public string EncodeFromBytes(byte[] srcBytes)
        {
            // Throws on a null array; an empty array skips both loops and yields an empty string.
            StringBuilder encBuilder = new StringBuilder();

            int srca, srcb, srcc;
            int encA, encB, encC, encD;
            int work;

            // Handles full three-byte groups and stops before a tail of one or two bytes. Example:
            // bytes 77, 97 and 110 give work 0x4D616E, which splits into 19, 22, 5 and 46, i.e.
            // TWFu.
            for (int i = 0; i <= srcBytes.Length - 3; i += 3)
            {
                srca = (int)srcBytes[i];
                srcb = (int)srcBytes[i + 1];
                srcc = (int)srcBytes[i + 2];

                work = 0;
                work = work + (srca << 16);
                work = work + (srcb << 8);
                work = work + srcc;

                encA = (work >> 18) & 0x3F;
                encB = (work >> 12) & 0x3F;
                encC = (work >> 6)  & 0x3F;
                encD = (work)       & 0x3F;

                encBuilder.Append(_encChar[encA]);
                encBuilder.Append(_encChar[encB]);
                encBuilder.Append(_encChar[encC]);
                encBuilder.Append(_encChar[encD]);
            }

            int fraction;
            // A leftover of one byte gives two characters plus ==, and two bytes give three
            // characters plus =. Example: the single byte 77 gives indices 19 and 16, so TQ==.
            fraction = srcBytes.Length % 3;

            if (fraction != 0)
            {
                if (fraction == 1)
                {
                    srca = (int)srcBytes[srcBytes.Length - 1];

                    work = 0;
                    work = work + (srca << 16);

                    encA = (work >> 18) & 0x3F;
                    encB = (work >> 12) & 0x3F;

                    encBuilder.Append(_encChar[encA]);
                    encBuilder.Append(_encChar[encB]);
                    encBuilder.Append("=");
                    encBuilder.Append("=");
                }
                else if (fraction == 2)
                {
                    srca = (int)srcBytes[srcBytes.Length - 2];
                    srcb = (int)srcBytes[srcBytes.Length - 1];

                    work = 0;
                    work = work + (srca << 16);
                    work = work + (srcb << 8);

                    encA = (work >> 18) & 0x3F;
                    encB = (work >> 12) & 0x3F;
                    encC = (work >> 6)  & 0x3F;

                    encBuilder.Append(_encChar[encA]);
                    encBuilder.Append(_encChar[encB]);
                    encBuilder.Append(_encChar[encC]);
                    encBuilder.Append("=");
                }
            }

            return encBuilder.ToString();
        }

        //---- 文字列をencodingからBase64文字列にencode ----
        public string EncodeFromString(string srcText, Encoding srcEncoding)
        {
            // srcEncoding decides which bytes get encoded, so the same text gives different Base64
            // under different encodings; a null text or encoding throws.
            byte[] srcTextBytes = srcEncoding.GetBytes(srcText);

            return EncodeFromBytes(srcTextBytes);
        }

        //---- Base64文字列からデコードしてバイナリーに戻す
        public byte[] DecodeToBytes(string srcText)
        {
            // Discards the error flag, so callers of this overload cannot tell malformed input
            // from valid input.
            bool detectedError;
            return DecodeToBytes(srcText, out detectedError);
        }

        //---- Base64文字列からデコードしてバイナリーに戻す
        public byte[] DecodeToBytes(string srcText, out bool detectedError)
        {
            // Invalid characters never throw: the group containing them is skipped, detectedError
            // is set and decoding continues with the next group.
            detectedError = false;
            
            MemoryStream decStream = new MemoryStream();

            int a, b, c, d;
            int retvalA, retvalB, retvalC;
            int work;

            bool matchPadding;

            int srcTextIndex = 0;

            // Line breaks are removed anywhere and whitespace only at both ends; spaces inside the
            // text remain, map to NONE and mark their group as bad.
            string trimed = srcText;
            trimed = trimed.Replace("\r", "");
            trimed = trimed.Replace("\n", "");
            trimed = trimed.Trim();

            // ASCII encoding turns characters outside ASCII into '?', which has no table entry and
            // therefore counts as an error.
            byte[] srcTextBytes = System.Text.Encoding.ASCII.GetBytes(trimed);

            // The strict less-than always leaves the last four characters for the padding-aware
            // code below, even when no padding is present; a '=' in an earlier group maps to
            // PADDING, fails the range test and flags an error.
            for (; srcTextIndex < (srcTextBytes.Length - 4); srcTextIndex += 4)
            {
                a = _decByte[(int)srcTextBytes[srcTextIndex]];
                b = _decByte[(int)srcTextBytes[srcTextIndex+1]];
                c = _decByte[(int)srcTextBytes[srcTextIndex+2]];
                d = _decByte[(int)srcTextBytes[srcTextIndex+3]];

                if (a < 64 && b < 64 && c < 64 && d < 64)
                {
                    // Four 6-bit values rebuild the 24-bit group, which splits back into three
                    // bytes.
                    work = 0;
                    work += a << 18;
                    work += b << 12;
                    work += c << 6;
                    work += d;

                    retvalA = (work >> 16) & 0xFF;
                    retvalB = (work >> 8 ) & 0xFF;
                    retvalC = (work      ) & 0xFF;

                    decStream.WriteByte((byte)retvalA);
                    decStream.WriteByte((byte)retvalB);
                    decStream.WriteByte((byte)retvalC);
                }
                else
                {
                    // エラー発生
                    detectedError = true;
                }
            }

            // Valid input has a length that is a multiple of four, so exactly four characters
            // remain here; any other remainder, including empty input, flags an error and leaves
            // those characters undecoded.
            int remaining = srcTextBytes.Length - srcTextIndex;
            if (remaining == 4)
            {
                matchPadding = false;

                // Neither of the last two characters is '=': a full group that yields three bytes.
                if (_decByte[(int)srcTextBytes[srcTextIndex+2]] != PADDING &&
                    _decByte[(int)srcTextBytes[srcTextIndex+3]] != PADDING)
                {
                    a = _decByte[(int)srcTextBytes[srcTextIndex]];
                    b = _decByte[(int)srcTextBytes[srcTextIndex+1]];
                    c = _decByte[(int)srcTextBytes[srcTextIndex+2]];
                    d = _decByte[(int)srcTextBytes[srcTextIndex+3]];

                    matchPadding = true;

                    if (a < 64 && b < 64 && c < 64 && d < 64)
                    {
                        work = 0;
                        work += a << 18;
                        work += b << 12;
                        work += c << 6;
                        work += d;

                        retvalA = (work >> 16) & 0xFF;
                        retvalB = (work >> 8 ) & 0xFF;
                        retvalC = (work      ) & 0xFF;

                        decStream.WriteByte((byte)retvalA);
                        decStream.WriteByte((byte)retvalB);
                        decStream.WriteByte((byte)retvalC);
                    }
                    else
                    {
                        // エラー発生
                        detectedError = true;
                    }
                }
                else if (_decByte[(int)srcTextBytes[srcTextIndex+2]] != PADDING &&
                         _decByte[(int)srcTextBytes[srcTextIndex+3]] == PADDING)
                {
                    // Only the last character is '=': three characters carry 18 bits, of which the
                    // top 16 become two bytes.
                    a = _decByte[(int)srcTextBytes[srcTextIndex]];
                    b = _decByte[(int)srcTextBytes[srcTextIndex+1]];
                    c = _decByte[(int)srcTextBytes[srcTextIndex+2]];

                    matchPadding = true;

                    if (a < 64 && b < 64 && c < 64)
                    {
                        work = 0;
                        work += a << 18;
                        work += b << 12;
                        work += c << 6;

                        retvalA = (work >> 16) & 0xFF;
                        retvalB = (work >> 8 ) & 0xFF;

                        decStream.WriteByte((byte)retvalA);
                        decStream.WriteByte((byte)retvalB);
                    }
                    else
                    {
                        // エラー発生
                        detectedError = true;
                    }
                }
                else if (_decByte[(int)srcTextBytes[srcTextIndex+2]] == PADDING &&
                         _decByte[(int)srcTextBytes[srcTextIndex+3]] == PADDING)
                {
                    // Both last characters are '=': two characters carry 12 bits, of which the top
                    // 8 become one byte. Example: TQ== gives 19 and 16, work 0x4D0000, and the
                    // byte 77.
                    a = _decByte[(int)srcTextBytes[srcTextIndex]];
                    b = _decByte[(int)srcTextBytes[srcTextIndex+1]];

                    matchPadding = true;

                    if (a < 64 && b < 64)
                    {
                        work = 0;
                        work += a << 18;
                        work += b << 12;

                        retvalA = (work >> 16) & 0xFF;

                        decStream.WriteByte((byte)retvalA);
                    }
                    else
                    {
                        // エラー発生
                        detectedError = true;
                    }
                }

                // Reached when the third character is '=' but the fourth is not, a pattern that no
                // branch accepts.
                if (matchPadding == false)
                {
                    // エラー発生
                    detectedError = true;
                }
            }
            else
            {
                // エラー発生
                detectedError = true;
            }

            // Returned even when detectedError is true, so callers must check the flag to know
            // whether bytes are missing.
            byte[] retvalBytes = decStream.ToArray();
            return retvalBytes;
        }

        //--- Base64文字列からデコードしてstringに戻す
        public string DecodeToSting(string srcText, Encoding dstEncoding)
        {
            bool detectedError;

            return DecodeToSting(srcText, dstEncoding, out detectedError);
        }

        //--- Base64文字列からデコードしてstringに戻す
        public string DecodeToSting(string srcText, Encoding dstEncoding, out bool detectedError)
        {
            // Bytes from bad groups are already missing, so the resulting string can come out
            // shortened instead of the call failing.
            byte[] retvalBytes = DecodeToBytes(srcText, out detectedError);

            return dstEncoding.GetString(retvalBytes);
        }

        //-- エンコード用データテーブル作成処理
        private void setupDataForEncode()
        {
            // Fills the standard Base64 alphabet: A–Z for 0–25, a–z for 26–51, digits for 52–61,
            // then + and / for 62 and 63.
            _encChar[ 0] = 'A'; _encChar[16] = 'Q'; _encChar[32] = 'g'; _encChar[48] = 'w';
            _encChar[ 1] = 'B'; _encChar[17] = 'R'; _encChar[33] = 'h'; _encChar[49] = 'x';
            _encChar[ 2] = 'C'; _encChar[18] = 'S'; _encChar[34] = 'i'; _encChar[50] = 'y';
            _encChar[ 3] = 'D'; _encChar[19] = 'T'; _encChar[35] = 'j'; _encChar[51] = 'z';
            _encChar[ 4] = 'E'; _encChar[20] = 'U'; _encChar[36] = 'k'; _encChar[52] = '0';
            _encChar[ 5] = 'F'; _encChar[21] = 'V'; _encChar[37] = 'l'; _encChar[53] = '1';
            _encChar[ 6] = 'G'; _encChar[22] = 'W'; _encChar[38] = 'm'; _encChar[54] = '2';
            _encChar[ 7] = 'H'; _encChar[23] = 'X'; _encChar[39] = 'n'; _encChar[55] = '3';
            _encChar[ 8] = 'I'; _encChar[24] = 'Y'; _encChar[40] = 'o'; _encChar[56] = '4';
            _encChar[ 9] = 'J'; _encChar[25] = 'Z'; _encChar[41] = 'p'; _encChar[57] = '5';
            _encChar[10] = 'K'; _encChar[26] = 'a'; _encChar[42] = 'q'; _encChar[58] = '6';
            _encChar[11] = 'L'; _encChar[27] = 'b'; _encChar[43] = 'r'; _encChar[59] = '7';
            _encChar[12] = 'M'; _encChar[28] = 'c'; _encChar[44] = 's'; _encChar[60] = '8';
            _encChar[13] = 'N'; _encChar[29] = 'd'; _encChar[45] = 't'; _encChar[61] = '9';
            _encChar[14] = 'O'; _encChar[30] = 'e'; _encChar[46] = 'u'; _encChar[62] = '+';
            _encChar[15] = 'P'; _encChar[31] = 'f'; _encChar[47] = 'v'; _encChar[63] = '/';
        }

        //-- デコード用データテーブル作成処理
        private void setupDataForDecode()
        {
            // Every byte starts as NONE, so any character not listed below is rejected.
            for (int i=0; i<256; i++)
            {
                _decByte[i] = NONE;
            }

            // '=' gets its own marker so the final-group logic can tell padding from an invalid
            // character.
            _decByte[(byte)'='] = PADDING;

            // Inverse of _encChar: each character maps back to the index it holds in
            // setupDataForEncode.
            _decByte[(byte)'+'] = 62;
            _decByte[(byte)'/'] = 63;

            _decByte[(byte)'0'] = 52;
            _decByte[(byte)'1'] = 53;
            _decByte[(byte)'2'] = 54;
            _decByte[(byte)'3'] = 55;
            _decByte[(byte)'4'] = 56;
            _decByte[(byte)'5'] = 57;
            _decByte[(byte)'6'] = 58;
            _decByte[(byte)'7'] = 59;
            _decByte[(byte)'8'] = 60;
            _decByte[(byte)'9'] = 61;

            _decByte[(byte)'A'] =  0;
            _decByte[(byte)'B'] =  1;
            _decByte[(byte)'C'] =  2;
            _decByte[(byte)'D'] =  3;
            _decByte[(byte)'E'] =  4;
            _decByte[(byte)'F'] =  5;
            _decByte[(byte)'G'] =  6;
            _decByte[(byte)'H'] =  7;
            _decByte[(byte)'I'] =  8;
            _decByte[(byte)'J'] =  9;
            _decByte[(byte)'K'] = 10;
            _decByte[(byte)'L'] = 11;
            _decByte[(byte)'M'] = 12;
            _decByte[(byte)'N'] = 13;
            _decByte[(byte)'O'] = 14;
            _decByte[(byte)'P'] = 15;
            _decByte[(byte)'Q'] = 16;
            _decByte[(byte)'R'] = 17;
            _decByte[(byte)'S'] = 18;
            _decByte[(byte)'T'] = 19;
            _decByte[(byte)'U'] = 20;
            _decByte[(byte)'V'] = 21;
            _decByte[(byte)'W'] = 22;
            _decByte[(byte)'X'] = 23;
            _decByte[(byte)'Y'] = 24;
            _decByte[(byte)'Z'] = 25;

            _decByte[(byte)'a'] = 26;
            _decByte[(byte)'b'] = 27;
            _decByte[(byte)'c'] = 28;
            _decByte[(byte)'d'] = 29;
            _decByte[(byte)'e'] = 30;
            _decByte[(byte)'f'] = 31;
            _decByte[(byte)'g'] = 32;
            _decByte[(byte)'h'] = 33;
            _decByte[(byte)'i'] = 34;
            _decByte[(byte)'j'] = 35;
            _decByte[(byte)'k'] = 36;
            _decByte[(byte)'l'] = 37;
            _decByte[(byte)'m'] = 38;
            _decByte[(byte)'n'] = 39;
            _decByte[(byte)'o'] = 40;
            _decByte[(byte)'p'] = 41;
            _decByte[(byte)'q'] = 42;
            _decByte[(byte)'r'] = 43;
            _decByte[(byte)'s'] = 44;
            _decByte[(byte)'t'] = 45;
            _decByte[(byte)'u'] = 46;
            _decByte[(byte)'v'] = 47;
            _decByte[(byte)'w'] = 48;
            _decByte[(byte)'x'] = 49;
            _decByte[(byte)'y'] = 50;
            _decByte[(byte)'z'] = 51;
        }
    }
}
