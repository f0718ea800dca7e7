/*
 * Converts text to a compact Base64 string and back. CompressString gzips the ASCII bytes and
 * prefixes the 4-byte uncompressed length; DecompressString reads that length to size its buffer
 * before inflating. The two must be used as a pair, since the output is not plain gzip.
 */
using System.IO;
using System.IO.Compression;
using System.Text;
using System;

namespace WELNOLIO.AI.ConvergenceAssistant.Classes
{
    static class StringCompressor
    {
        /// <summary>
        /// Compresses the string.
        /// </summary>
        /// <param name="text">The text.</param>
        /// <returns></returns>
        public static string CompressString(string text)
        {
            // ASCII encoding turns every non-ASCII character into '?', so such text does not
            // survive a round trip.
            var buffer = Encoding.ASCII.GetBytes(text);
            var ms = new MemoryStream();
            // leaveOpen is true so ms can still be read after disposing zip, which writes the
            // final gzip block.
            using (var zip = new GZipStream(ms, CompressionMode.Compress, true))
            {
                zip.Write(buffer, 0, buffer.Length);
            }

            ms.Position = 0;
            var compressed = new byte[ms.Length];
            ms.Read(compressed, 0, compressed.Length);

            // Layout: bytes 0 to 3 hold the original length in the platform's byte order, followed
            // by the gzip data.
            var gzBuffer = new byte[compressed.Length + 4];
            Buffer.BlockCopy(compressed, 0, gzBuffer, 4, compressed.Length);
            Buffer.BlockCopy(BitConverter.GetBytes(buffer.Length), 0, gzBuffer, 0, 4);
            return Convert.ToBase64String(gzBuffer);
        }
        /// <summary>
        /// Decompresses the string.
        /// </summary>
        /// <param name="compressedText">The compressed text.</param>
        /// <returns></returns>
        public static string DecompressString(string compressedText)
        {
            var gzBuffer = Convert.FromBase64String(compressedText);
            using (var ms = new MemoryStream())
            {
                // Input that decodes to fewer than 4 bytes throws here.
                var msgLength = BitConverter.ToInt32(gzBuffer, 0);
                ms.Write(gzBuffer, 4, gzBuffer.Length - 4);

                var buffer = new byte[msgLength];

                ms.Position = 0;
                using (var zip = new GZipStream(ms, CompressionMode.Decompress))
                {
                    var offset = 0;
                    int read;
                    // Read may return fewer bytes than requested, so the loop runs until the
                    // buffer is full or the stream ends; a short stream leaves trailing zero
                    // bytes.
                    while (offset < buffer.Length && (read = zip.Read(buffer, offset, buffer.Length - offset)) > 0)
                    {
                        offset += read;
                    }
                }

                return Encoding.ASCII.GetString(buffer);
            }
        }
    }
}
