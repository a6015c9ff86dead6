/*
 * Spanish OCR language pack: supplies its code, display name and a deploy step that passes an
 * archive named from the code to a shared deployment helper.
 */
namespace IronOcr.Languages
{
    using System.ComponentModel;
    using System.Reflection;

    public class Spanish : IOcrLanguagePack
    {
        internal Spanish()
        {
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override void Deploy(string path)
        {
            // With code "spa" the archive name is "spa.zip"; the assembly comes from the runtime
            // type.
            OcrBinaryDeployment.AdaptiveDeployment.DeployLang(path, LanguageCode + ".zip", Assembly.GetAssembly(GetType()));
        }

        public override string ToString()
        {
            return "Spanish";
        }

        /// <summary>
        /// Each read builds a new instance.
        /// </summary>
        public static IOcrLanguagePack OcrLanguagePack
        {
            get
            {
                return new Spanish();
            }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override string LanguageCode
        {
            get
            {
                return "spa";
            }
        }
    }
}
