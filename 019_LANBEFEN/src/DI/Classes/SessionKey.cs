namespace DI.Classes
{
    /// <summary>
    /// The client's 3DES session key as a value; SessionKeyClass carries the same two arrays
    /// through XML.
    /// </summary>
    [System.Serializable]
    public struct SessionKey
    {
        public byte[] key;
        public byte[] iv;
    }
}
