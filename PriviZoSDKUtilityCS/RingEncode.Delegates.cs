namespace PriviZo.SDK.Utility
{
    /// <summary>
    /// The types of RingEncode's encodeFinish and decodeFinish events.
    /// </summary>
    public delegate void EncodeFinished();

    public delegate void DecodeFinished();
}
