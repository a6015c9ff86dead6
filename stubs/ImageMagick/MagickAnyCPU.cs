// Stands in for ImageMagick.MagickAnyCPU of the Magick.NET "AnyCPU" build, which no registry
// here serves. Written from its one caller (AdvancedOcr.Read), which only sets the flag.
namespace ImageMagick
{
    internal static class MagickAnyCPU
    {
        /// <summary>
        /// Whether the native ImageMagick files are unpacked once into a cache folder shared by
        /// every process. This library does not use ImageMagick, so the flag only records the
        /// caller's choice.
        /// </summary>
        public static bool HasSharedCacheDirectory { get; set; }
    }
}
