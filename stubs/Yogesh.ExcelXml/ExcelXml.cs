// Stand-in for the Yogesh.ExcelXml library (not served by NuGet): reads and writes Excel 2003
// SpreadsheetML workbooks (one <Worksheet> per sheet, <Row>/<Cell>/<Data>), with only the members
// the project calls.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Yogesh.ExcelXml
{
    [Flags] public enum BorderSides { None = 0, Left = 1, Top = 2, Right = 4, Bottom = 8, All = 15 }
    public enum HorizontalAlignment { Automatic, Left, Center, Right }

    public class FontOptions { public bool Bold { get; set; } }
    public class AlignmentOptions { public HorizontalAlignment Horizontal { get; set; } }
    public class BorderOptions { public BorderSides Sides { get; set; } }
    public class InteriorOptions { public Color Color { get; set; } }

    public class XmlStyle
    {
        public FontOptions Font { get; } = new FontOptions();
        public AlignmentOptions Alignment { get; } = new AlignmentOptions();
        public BorderOptions Border { get; } = new BorderOptions();
        public InteriorOptions Interior { get; } = new InteriorOptions();
        internal string Key { get { return Font.Bold + "," + Alignment.Horizontal + "," + Border.Sides + "," + Interior.Color.ToArgb(); } }
    }

    public class Cell
    {
        internal Row Owner;
        internal int MergeAcross;
        public object Value { get; set; }
        public bool IsEmpty { get { return Value == null || Value.ToString().Length == 0; } }
        public XmlStyle Style { get; } = new XmlStyle();
        public BorderOptions Border { get { return Style.Border; } }
    }

    /// <summary>Cells first..last of one row; a setting made on it goes to each of them.</summary>
    public class Range
    {
        private readonly List<Cell> _cells;
        public Range(Cell first, Cell last)
        {
            int a = first.Owner.Cells.IndexOf(first), b = first.Owner.Cells.IndexOf(last);
            _cells = first.Owner.Cells.GetRange(a, b - a + 1);
            Font = new RangeFont(_cells); Border = new RangeBorder(_cells); Alignment = new RangeAlignment(_cells);
        }
        public RangeFont Font { get; }
        public RangeBorder Border { get; }
        public RangeAlignment Alignment { get; }
        public void Merge() { _cells[0].MergeAcross = _cells.Count - 1; }

        public class RangeFont
        {
            private readonly List<Cell> _c; internal RangeFont(List<Cell> c) { _c = c; }
            public bool Bold { set { _c.ForEach(x => x.Style.Font.Bold = value); } }
        }
        public class RangeBorder
        {
            private readonly List<Cell> _c; internal RangeBorder(List<Cell> c) { _c = c; }
            public BorderSides Sides { set { _c.ForEach(x => x.Style.Border.Sides = value); } }
        }
        public class RangeAlignment
        {
            private readonly List<Cell> _c; internal RangeAlignment(List<Cell> c) { _c = c; }
            public HorizontalAlignment Horizontal { set { _c.ForEach(x => x.Style.Alignment.Horizontal = value); } }
        }
    }

    public class Row
    {
        internal readonly List<Cell> Cells = new List<Cell>();
        public int CellCount { get { return Cells.Count; } }
        public Cell this[int col]
        {
            get { while (Cells.Count <= col) Cells.Add(new Cell { Owner = this }); return Cells[col]; }
        }
    }

    public class Worksheet
    {
        private readonly List<Row> _rows = new List<Row>();
        public string Name { get; set; }
        /// <summary>Rows kept in view while scrolling.</summary>
        public int FreezeTopRows { get; set; }
        public Worksheet(string name) { Name = name; }
        /// <summary>Removes the column from every row; the columns right of it move left.</summary>
        public void DeleteColumn(int col)
        {
            foreach (Row r in _rows) if (col < r.Cells.Count) r.Cells.RemoveAt(col);
        }
        public int RowCount { get { return _rows.Count; } }
        public int ColumnCount { get { return _rows.Count == 0 ? 0 : _rows.Max(r => r.CellCount); } }
        public Row this[int row]
        {
            get { while (_rows.Count <= row) _rows.Add(new Row()); return _rows[row]; }
        }
        public Cell this[int col, int row] { get { return this[row][col]; } }
        public Row AddRow() { return this[_rows.Count]; }
    }

    public class ExcelXmlWorkbook
    {
        private static readonly XNamespace Ss = "urn:schemas-microsoft-com:office:spreadsheet";
        private static readonly XNamespace X = "urn:schemas-microsoft-com:office:excel";
        private readonly List<Worksheet> _sheets = new List<Worksheet>();

        public int SheetCount { get { return _sheets.Count; } }
        public Worksheet this[int i] { get { while (_sheets.Count <= i) _sheets.Add(new Worksheet("Sheet" + (_sheets.Count + 1))); return _sheets[i]; } }
        /// <summary>The sheet of that name; a new one is added when there is none.</summary>
        public Worksheet this[string name]
        {
            get
            {
                Worksheet s = _sheets.FirstOrDefault(x => x.Name == name);
                if (s == null) { s = new Worksheet(name); _sheets.Add(s); }
                return s;
            }
        }

        /// <summary>Reads a SpreadsheetML workbook file; null when it is missing or holds none.</summary>
        public static ExcelXmlWorkbook Import(string fileName)
        {
            if (!File.Exists(fileName)) return null;
            using (FileStream fs = File.OpenRead(fileName)) return Import(fs);
        }

        /// <summary>Reads a SpreadsheetML workbook; null when the stream holds none.</summary>
        public static ExcelXmlWorkbook Import(Stream stream)
        {
            XElement root;
            try { root = XDocument.Load(stream).Root; } catch (Exception) { return null; }
            if (root == null || root.Name != Ss + "Workbook") return null;
            ExcelXmlWorkbook wb = new ExcelXmlWorkbook();
            foreach (XElement ws in root.Elements(Ss + "Worksheet"))
            {
                Worksheet sheet = wb[(string)ws.Attribute(Ss + "Name") ?? "Sheet" + (wb.SheetCount + 1)];
                int r = 0;
                foreach (XElement row in ws.Elements(Ss + "Table").Elements(Ss + "Row"))
                {
                    r = Index(row, r);
                    int c = 0;
                    foreach (XElement cell in row.Elements(Ss + "Cell"))
                    {
                        c = Index(cell, c);
                        XElement data = cell.Element(Ss + "Data");
                        if (data != null)
                            sheet[c, r].Value = (string)data.Attribute(Ss + "Type") == "Number"
                                ? (object)double.Parse(data.Value, CultureInfo.InvariantCulture) : data.Value;
                        int merge = (int?)cell.Attribute(Ss + "MergeAcross") ?? 0;
                        sheet[c, r].MergeAcross = merge;
                        c += 1 + merge;
                    }
                    r++;
                }
                XElement split = ws.Elements(X + "WorksheetOptions").Elements(X + "SplitHorizontal").FirstOrDefault();
                if (split != null) sheet.FreezeTopRows = int.Parse(split.Value);
            }
            return wb;
        }

        private static int Index(XElement e, int next)
        {
            XAttribute a = e.Attribute(Ss + "Index");
            return a == null ? next : int.Parse(a.Value) - 1;
        }

        public void Export(string fileName)
        {
            using (FileStream fs = File.Create(fileName)) Export(fs);
        }

        public void Export(Stream stream)
        {
            Dictionary<string, XElement> styles = new Dictionary<string, XElement>();
            XElement root = new XElement(Ss + "Workbook", new XAttribute(XNamespace.Xmlns + "ss", Ss), new XElement(Ss + "Styles"),
                _sheets.Select(s => new XElement(Ss + "Worksheet", new XAttribute(Ss + "Name", s.Name),
                    new XElement(Ss + "Table", Enumerable.Range(0, s.RowCount).Select(r => RowXml(s[r], styles))),
                    s.FreezeTopRows > 0 ? new XElement(X + "WorksheetOptions", new XElement(X + "FreezePanes"), new XElement(X + "FrozenNoSplit"),
                        new XElement(X + "SplitHorizontal", s.FreezeTopRows), new XElement(X + "TopRowBottomPane", s.FreezeTopRows)) : null)));
            root.Element(Ss + "Styles").Add(styles.Values);
            new XDocument(new XProcessingInstruction("mso-application", "progid=\"Excel.Sheet\""), root).Save(stream);
        }

        private static XElement RowXml(Row row, Dictionary<string, XElement> styles)
        {
            XElement x = new XElement(Ss + "Row");
            int covered = 0;
            bool gap = false;
            for (int c = 0; c < row.CellCount; c++)
            {
                Cell cell = row[c];
                if (covered > 0) { covered--; gap = true; continue; }
                XElement e = CellXml(cell);
                if (!styles.ContainsKey(cell.Style.Key)) styles[cell.Style.Key] = StyleXml(cell.Style, "s" + (styles.Count + 1));
                e.Add(new XAttribute(Ss + "StyleID", (string)styles[cell.Style.Key].Attribute(Ss + "ID")));
                if (gap) { e.Add(new XAttribute(Ss + "Index", c + 1)); gap = false; }
                if (cell.MergeAcross > 0) { e.Add(new XAttribute(Ss + "MergeAcross", cell.MergeAcross)); covered = cell.MergeAcross; }
                x.Add(e);
            }
            return x;
        }

        private static XElement StyleXml(XmlStyle st, string id)
        {
            XElement e = new XElement(Ss + "Style", new XAttribute(Ss + "ID", id));
            if (st.Alignment.Horizontal != HorizontalAlignment.Automatic)
                e.Add(new XElement(Ss + "Alignment", new XAttribute(Ss + "Horizontal", st.Alignment.Horizontal)));
            if (st.Border.Sides != BorderSides.None)
                e.Add(new XElement(Ss + "Borders", new[] { BorderSides.Left, BorderSides.Top, BorderSides.Right, BorderSides.Bottom }
                    .Where(b => (st.Border.Sides & b) != 0).Select(b => new XElement(Ss + "Border", new XAttribute(Ss + "Position", b),
                        new XAttribute(Ss + "LineStyle", "Continuous"), new XAttribute(Ss + "Weight", 1)))));
            if (st.Font.Bold) e.Add(new XElement(Ss + "Font", new XAttribute(Ss + "Bold", 1)));
            if (!st.Interior.Color.IsEmpty)
                e.Add(new XElement(Ss + "Interior", new XAttribute(Ss + "Color", ColorTranslator.ToHtml(Color.FromArgb(st.Interior.Color.ToArgb()))), new XAttribute(Ss + "Pattern", "Solid")));
            return e;
        }

        private static XElement CellXml(Cell cell)
        {
            if (cell.Value == null) return new XElement(Ss + "Cell");
            bool num = cell.Value is double || cell.Value is int || cell.Value is float || cell.Value is decimal;
            string text = num ? Convert.ToString(cell.Value, CultureInfo.InvariantCulture) : cell.Value.ToString();
            return new XElement(Ss + "Cell", new XElement(Ss + "Data", new XAttribute(Ss + "Type", num ? "Number" : "String"), text));
        }
    }
}
