namespace SeldeVia
{
    /// <summary>
    /// The licence strings that odaOBJ hands to the drawing SDK when it activates it. The
    /// project's own licence is not part of its files, so none is held here.
    /// </summary>
    public static class ActivationData
    {
        public const string userInfo = "";
        public const string userSignature = "";
    }
}
