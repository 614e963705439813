using System;
using System.IO;
using System.Xml.Serialization;
using MyApp.Interfaces;

namespace MyApp.MeasurementValue
{
    /// <summary>
    /// Measurement values of one remote tick, sent from the station to the admin as XML text in parts.
    /// </summary>
    [Serializable]
    public class Document : IPubnubPart
    {
        public MeasurementValueItemCollection MeasurementValueItems { get; set; }

        public Document()
        {
            MeasurementValueItems = new MeasurementValueItemCollection();
        }

        public Document(MeasurementValueItemCollection items)
        {
            MeasurementValueItems = items;
        }

        public string ToPubnubString()
        {
            using (StringWriter writer = new StringWriter())
            {
                new XmlSerializer(typeof(Document)).Serialize(writer, this);
                return writer.ToString();
            }
        }

        public object FromPubnubString(string t)
        {
            using (StringReader reader = new StringReader(t))
                return new XmlSerializer(typeof(Document)).Deserialize(reader);
        }
    }
}
