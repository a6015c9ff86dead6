/*
 * Declares the English pack; its code "eng" names the zip "eng.zip" that the inherited Deploy
 * unpacks into tessdata.
 */
namespace IronOcr.Languages
{
    /// <summary>English, the default language of <see cref="IronOcr.AdvancedOcr"/>.</summary>
    public class English : IOcrLanguagePack
    {
        internal English()
        {
        }

        public override string ToString()
        {
            return "English";
        }

        /// <summary>
        /// Each read builds a new instance.
        /// </summary>
        public static IOcrLanguagePack OcrLanguagePack
        {
            get { return new English(); }
        }

        public override string LanguageCode
        {
            get { return "eng"; }
        }
    }
}
