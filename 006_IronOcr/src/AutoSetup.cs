using Tesseract;

namespace IronOcr
{
    internal static class AutoSetup
    {
        /// <summary>Folder holding x64/ (native libraries) and tessdata/ (language data).</summary>
        internal static string DeployPath { get; private set; }

        /// <summary>
        /// Unpacks the native Tesseract, Leptonica and PDFium libraries and has the Tesseract
        /// wrapper load them from there.
        /// </summary>
        internal static void SetupAnyCPUTesseract()
        {
            DeployPath = OcrBinaryDeployment.AdaptiveDeployment.DeployDefault(IronOcrInstallation.InstallationPath);
            TesseractEnviornment.CustomSearchPath = DeployPath;
        }
    }
}
