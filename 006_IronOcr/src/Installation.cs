namespace IronOcr
{
    public static class IronOcrInstallation
    {
        /// <summary>
        /// Folder that receives the native libraries and language data. Blank (the default)
        /// means a folder under the system temp folder.
        /// </summary>
        public static string InstallationPath { get; set; } = "";
    }
}
