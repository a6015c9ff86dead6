namespace IronOcr.Languages
{
    using System.Reflection;

    /// <summary>
    /// A Tesseract language: its code and the traineddata that its assembly carries as the
    /// embedded zip "&lt;code&gt;.zip".
    /// </summary>
    public abstract class IOcrLanguagePack
    {
        /// <summary>The Tesseract language code, also the name of its traineddata.</summary>
        public abstract string LanguageCode { get; }

        /// <summary>Unpacks the language's traineddata into path/tessdata.</summary>
        public virtual void Deploy(string path)
        {
            OcrBinaryDeployment.AdaptiveDeployment.DeployLang(path, LanguageCode + ".zip", Assembly.GetAssembly(GetType()));
        }
    }
}
