namespace MyApp.FormConfig {
  using System;
  using System.Xml;
  using System.Xml.Schema;
  using System.Xml.Serialization;
  using System.Windows.Forms;
  using System.Collections.ObjectModel;
  using ASAP2Lib;
  using static ASAP2Lib.ASAP2_SectionsForm;
  using MyApp;
  using MyApp.Utils;
  using MyApp.Comp;
  using TreeNode = ASAP2Lib.ASAP2_SectionsForm.TreeNode;

  /// <summary>
  /// FormConfigCollection
  /// </summary>
  public class FormConfigCollection : Collection<IFormConfig>, IXmlSerializable {

    /// <summary>デフォルトコンストラクタ</summary>
    public FormConfigCollection() { }

    /// <summary>IFormConfig の ASAP2 プロジェクトと読み込んた ASAP2 データファイルとの照合．</summary>
    public void RefreshNodes(Func<TreeNode, TreeNode> node_getter) {
      foreach (IFormConfig config in this) {
        config.RefreshNodes(node_getter);
      }
    }

    /// <summary>デフォルトの IXmlSerializable のメソッド</summary>
    public XmlSchema GetSchema() { return null; }
    /// <summary>FormConfig の型を認識して Deserialize を行うメソッド</summary>
    /// <param name="reader"></param>
    public void ReadXml(XmlReader reader) {
      reader.MoveToContent();
      // An empty collection element has no end tag of its own: the next end tag is its parent's.
      bool is_empty = reader.IsEmptyElement;
      reader.ReadStartElement();
      if (is_empty) return;
      while (reader.IsStartElement(GLB.FORM_CONFIG_NODE)) {
        string name = reader.GetAttribute(GLB.TYPE_ATTRIBUTE);
        // The type attribute is looked up as a name registered in CompHelper; WriteXml writes the
        // full type name, so both must use the same key.
        CompItem comp = CompHelper.CompItems.Find(name);
        if (comp == null) {
          // An unknown type shows a message and the element is skipped, and loading continues with
          // the next one.
          MessageBox.Show(GLB.UNKNOWN_TYPE + name);
          reader.Skip();
          continue;
        } else {
          Type type = Type.GetType(comp.GetTypeNameString());
          if (type == null) {
            MessageBox.Show(GLB.TYPE_NOT_FOUND + name);
            reader.Skip();
            continue;
          } else {
            XmlSerializer serializer = new XmlSerializer(type);
            // Steps inside the wrapper element so the serializer reads the inner element that
            // Serialize wrote.
            reader.ReadStartElement(GLB.FORM_CONFIG_NODE);
            this.Add((IFormConfig)serializer.Deserialize(reader));
          }
        }
        // Closes the wrapper of a read config; a skipped element was passed over whole above.
        reader.ReadEndElement();
      }
      // Anything but the collection's closing tag here is an error in the file and is reported.
      reader.ReadEndElement();
    }
    /// <summary>FormConfig の型を認識して Serialize を行うメソッド</summary>
    /// <param name="writer"></param>
    public void WriteXml(XmlWriter writer) {
      foreach(IFormConfig config in this) {
        writer.WriteStartElement(GLB.FORM_CONFIG_NODE);
        // The full type name is written so ReadXml can choose the right serializer for each mixed
        // config type.
        writer.WriteAttributeString(GLB.TYPE_ATTRIBUTE, config.GetType().FullName);
        XmlSerializer serializer = new XmlSerializer(config.GetType());
        serializer.Serialize(writer, config);
        writer.WriteEndElement();
      }
    }
  }
}
