/*
 * Holds the cover tag and tests a spec's tag against it by exact match.
 */
namespace dalviVo
{
    internal static class TeTecSpecExtension
    {
        public static readonly string COVER_TAG = "COPERTINA";

        public static bool IsCover(this TeTecSpec tecSpec)
            => tecSpec.tag == COVER_TAG;
    }
}
