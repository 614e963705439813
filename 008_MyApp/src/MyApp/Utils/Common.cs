/*
 * Converts objects to and from XML text with XmlSerializer. Serialize writes indented XML with a
 * declaration, and Deserialize reads such text back into T.
 */
namespace MyApp.Utils
{
    public static class Common
    {
        /// <summary>
        /// オブジェクトをXMLストリングにシリアル化する
        /// </summary>
        /// <typeparam name="T">シリアル化する型。</typeparam>
        /// <param name="value">シリアル化するオブジェクト。</param>
        /// <returns>シリアル化するXMLストリング。</returns>
        public static string Serialize<T>(T value)
        {
            // A null value yields null rather than an empty document; Deserialize maps null or
            // empty text back to default(T).
            if (value == null)
            {
                return null;
            }

            // The serializer is built per call from the static type T, not from the runtime type
            // of value.
            var serializer = new System.Xml.Serialization.XmlSerializer(typeof(T));
            var settings = new System.Xml.XmlWriterSettings();

            settings.Encoding = new System.Text.UnicodeEncoding(false, false);
            settings.Indent = true;
            settings.OmitXmlDeclaration = false;


            using (var textWriter = new System.IO.StringWriter())
            {
                // The XmlWriter is disposed before textWriter is read, which flushes its buffered
                // output into the StringWriter; otherwise the XML could come back truncated.
                using (var xmlWriter = System.Xml.XmlWriter.Create(textWriter, settings))
                {
                    serializer.Serialize(xmlWriter, value);
                }
                return textWriter.ToString();
            }
        }

        /// <summary>
        /// XMLストリングからオブジェクトを作成する
        /// </summary>
        /// <typeparam name="T">デシリアル化する型。</typeparam>
        /// <param name="xml">デシリアル化するXMLストリング。</param>
        /// <exception cref="InvalidOperationException">xmlに有効なXMLが含まれていない場合。</exception>
        /// <returns>デシリアル化されたオブジェクト。パラメータのxmlがnullの場合、型の初期値。</returns>
        public static T Deserialize<T>(string xml)
        {
            // Empty text is treated like null here and returns default(T), e.g. null for reference
            // types.
            if (string.IsNullOrEmpty(xml))
            {
                return (default(T));
            }

            var serializer = new System.Xml.Serialization.XmlSerializer(typeof(T));
            var settings = new System.Xml.XmlReaderSettings();


            using (var textWriter = new System.IO.StringReader(xml))
            {
                using (var xmlWriter = System.Xml.XmlReader.Create(textWriter, settings))
                {
                    return ((T)serializer.Deserialize(xmlWriter));
                }
            }
        }
    }
}
