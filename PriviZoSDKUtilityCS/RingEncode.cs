/*
 * Keeps a source and a destination file path and declares events for when encoding or decoding
 * finishes.
 */
namespace PriviZo.SDK.Utility
{
    public partial class RingEncode
    {
        private string strSourceFile;
        private string strDestFile;

        public RingEncode()
        {
        }

        public event EncodeFinished encodeFinish;

        public event DecodeFinished decodeFinish;
    }
}
