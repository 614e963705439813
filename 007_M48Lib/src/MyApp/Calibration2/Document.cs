/*
 * Holds one calibration and moves it in and out of text, files and streams. A calibration is a
 * CalibrationItemCollection plus the workspace and firmware details it was taken with. Files are
 * read and written as Common.Serialize text in code page 1252, while streams and the Pubnub
 * strings go through XmlSerializer directly. The static Open and Save methods show any exception
 * through AppContext.ShowError and report failure as null or false instead of throwing. Save first
 * stamps Time with the current time.
 */
using MyApp.Interfaces;
using CustomLib;
using MyApp.Utils;
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace MyApp.Calibration2
{
    [Serializable]
    public class Document : IPubnubPart
    {
        public CalibrationItemCollection CalibrationItems { get; set; }

        public DateTime Time { get; set; }

        //Workspace data
        public string WorkspaceFileName { get; set; }
        public UInt16 WorkspaceRevision { get; set; }
        public string ExpectedFirmwareVersion { get; set; }
        public string FirmwareVersionRead { get; set; }

        /// <summary>
        /// The copy is made by a serialize and deserialize round trip, so doc is a separate object
        /// rebuilt from the text form of this one. Members the serializer skips do not carry over.
        /// </summary>
        public void CopyTo(out Document doc)
        {
            string serialized_string = Common.Serialize(this);
            doc = Common.Deserialize<Document>(serialized_string);
        }

        public Document()
        {
            CalibrationItems = new CalibrationItemCollection();
        }

        public Document(CalibrationItemCollection items)
        {
            CalibrationItems = items;
        }

        /// <summary>
        /// Declared with new, not override, so it runs only through a Document-typed reference.
        /// Calls to object.ToString and formatting through an object reference get the base result.
        /// SortByName is called on the stored collection before its text is taken.
        /// </summary>
        new public string ToString()
        {
            CalibrationItems.SortByName();
            return CalibrationItems.ToString();
        }

        public string ToPubnubString()
        {
            
            XmlSerializer serializer = new XmlSerializer(typeof(Document));
            string str;
            using (StringWriter textWriter = new StringWriter())
            {
                serializer.Serialize(textWriter, this);
                str = textWriter.ToString();
                if (String.IsNullOrEmpty(str))
                    return "";
            }
            return str;
        }

        /// <summary>
        /// Returns a new Document and leaves this instance untouched. Malformed XML makes
        /// XmlSerializer throw, and nothing here catches it.
        /// </summary>
        public object FromPubnubString(string t)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(Document));
            Document doc;
            using (StringReader reader = new StringReader(t))
            {
                doc = (Document)serializer.Deserialize(reader);
            }
            return doc;
            
        }


        /// <summary>
        /// base_path and file_name are joined with a backslash. On a failed read, Open has already
        /// shown its error, and an empty collection is returned.
        /// </summary>
        public static CalibrationItemCollection OpenCalibrationItemsFromFile(string base_path, string file_name)
        {
            Document d = Open(base_path + "\\" + file_name);
            if (d == null)
                return new CalibrationItemCollection();
            return d.CalibrationItems;
        }

        /// <summary>
        /// Unlike the file versions, failures here are silent. Any exception, including one from a
        /// null document, gives an empty collection.
        /// </summary>
        public static CalibrationItemCollection OpenCalibrationItemsFromString(string content)
        {
            try
            {
                Document d = Common.Deserialize<Document>(content);
                return d.CalibrationItems;
            } catch(Exception)
            {
            }
            return new CalibrationItemCollection();
        }



        public static Document Open(string nome_file)
        {
            try
            {
                String str = File.ReadAllText(nome_file, System.Text.Encoding.GetEncoding(1252));
                Document c = Common.Deserialize<Document>(str);
                return c;
            }
            catch (Exception ex)
            {
                AppContext.ShowError(ex.Message);
            }
            return null;
        }

        public static Document Open(Stream s)
        {
            try
            {
                XmlSerializer serializer = new XmlSerializer(typeof(Document));
                return (Document)serializer.Deserialize(s);
            }
            catch (Exception ex)
            {
                AppContext.ShowError(ex.Message);
            }
            // As in the file overload, a failed read gives null, which the callers check.
            return null;
        }

        public static bool Save(string nome_file, Document o)
        {
            // Time changes on the caller's object even when the write that follows fails.
            o.Time = DateTime.Now;
            try
            {
                string str = Common.Serialize(o);
                File.WriteAllText(nome_file, str, System.Text.Encoding.GetEncoding(1252));
                return true;
            }
            catch (Exception ex)
            {
                AppContext.ShowError(ex.Message);
            }
            return false;
        }


        public static bool Save(Stream s, Document o)
        {
            o.Time = DateTime.Now;
            try
            {
                XmlSerializer serializer = new XmlSerializer(typeof(Document));
                // Writes at the stream's current position and neither rewinds nor closes the
                // stream. Helper copies the bytes out with ToArray, which ignores the position.
                serializer.Serialize(s, o);
                return true; // successfully saved

            }
            catch (Exception ex)
            {
                AppContext.ShowError(ex.Message);
            }
            return false; //Data save failed.


        }






    }

}
