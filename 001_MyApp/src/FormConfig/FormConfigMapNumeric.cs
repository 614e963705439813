/*
 * Holds the display settings of a numeric map window and makes an independent copy of them on
 * request. FormConfigMapNumeric keeps one MapNumericOptions instance, created lazily if it is ever
 * null, and Clone first copies the base configuration and then swaps in a cloned options object.
 * MapNumericOptions stores each color and font twice: as a Serializable type for XML and as a
 * plain Color or Font for the property grid. Both faces of a pair read and write the same private
 * field, so a change through one is seen at once through the other.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Xml.Serialization;

using CommonLib;
using CommonLib.Collections;
using CommonLib.Controls.PropertyGridLayout;
using CommonLib.EditorsUI;
using CommonLib.TypeConverters;

namespace MyApp.FormConfig
{
    /// <summary>
    /// Classe di configurazione per le finestre di tipo Map Numeric
    /// </summary>
    [Serializable]
    public class FormConfigMapNumeric : FormConfigBase
    {
        //Proprietà di FormConfigMapNumeric: INIZIO
        //-------------------------------------------------------------------------

        /// <summary>
        /// Opzioni di visualizzazione dei dati
        /// </summary>
        private MapNumericOptions _CurrentMapNumericOptions;
        /// <summary>
        /// Returns the stored options; the null check rebuilds a fresh defaults object whenever the
        /// field is null, for example after the setter was given null, so callers never get null
        /// back.
        /// </summary>
        public MapNumericOptions CurrentMapNumericOptions
        {
            get 
            {
                if (_CurrentMapNumericOptions == null) _CurrentMapNumericOptions = new MapNumericOptions();
                return _CurrentMapNumericOptions; 
            }
            set { _CurrentMapNumericOptions = value; }
        }
        //-------------------------------------------------------------------------
        //Proprietà di FormConfigMapNumeric: FINE

        //Costanti private e protette: INIZIO 
        //-------------------------------------------------------------------------
        protected const string _DEFAULT_TITLE = "Map";
        //-------------------------------------------------------------------------
        //Costanti private e protette: FINE

        //Costruttori di FormConfigMapNumeric: INIZIO
        //-------------------------------------------------------------------------
        /// <summary>
        /// costruttore di FormConfigMapNumeric
        /// </summary>
        public FormConfigMapNumeric()
            : base() { }

        /// <summary>
        /// costruttore di FormConfigMapNumeric 2, con identificazione di un id pagina e di un id form
        /// </summary>
        /// <param name="form_id">Id della form</param>
        /// <param name="page_key">Chiave pagina MeasureDefinition</param>
        /// <param name="p_container_width">Larghezza del contenitore</param>
        public FormConfigMapNumeric(int form_id, string page_key, int p_container_width)
            : base(form_id, page_key, p_container_width)
        {
            // Only this constructor sets the default title "Map"; the parameterless one, which XML
            // deserialization uses, leaves Title as the base class sets it.
            Title = _DEFAULT_TITLE;

            //Creo nuovi oggetti
            CurrentMapNumericOptions = new MapNumericOptions();
        }
        //-------------------------------------------------------------------------
        //Costruttori di FormConfigMapNumeric: FINE

        //Metodi di FormConfigMapNumeric: INIZIO
        //-------------------------------------------------------------------------

        //Clone: INIZIO
        //-------------------------------------------------------------------------
        public override object Clone()
        {
            // Copies the base configuration first, then replaces its options with a new
            // MapNumericOptions, so the copy and this instance no longer hold the same options
            // object and editing one leaves the other untouched.
            FormConfigMapNumeric res = (FormConfigMapNumeric)base.Clone();

            //effettuo una copia completa di ritorno
            res.CurrentMapNumericOptions = (MapNumericOptions)this.CurrentMapNumericOptions.Clone();

            return res;
        }
        //-------------------------------------------------------------------------
        //Clone: FINE
        //-------------------------------------------------------------------------
        //-------------------------------------------------------------------------
        //Metodi di FormConfigMapNumeric: FINE

        //Classi incluse INIZIO
        //-------------------------------------------------------------------------
        [Serializable]
        public class MapNumericOptions : ICloneable, IFormConfigOptions
        {
            /// <summary>
            /// Hidden from the property grid by Browsable(false), but it has no XmlIgnore, so it is
            /// still written and read with the rest of the options.
            /// </summary>
            [Category("Options"),Browsable(false),NotifyParentProperty(true)]
            public Int32 UpgradeValue { get; set; }

            //Dot
            private SerializableColor _DotColorSecondary;
            /// <summary>
            /// The Serializable twin of DotColorSecondary: hidden from the grid but serialized,
            /// while the Color version below is shown in the grid and skipped by XmlIgnore.
            /// </summary>
            [Browsable(false)]
            public SerializableColor DotColorSecondaryEx
            {
                get { return _DotColorSecondary; }
                set { _DotColorSecondary = value; }
            }
            [Category("Dot")]
            [XmlIgnore()]
            public Color DotColorSecondary
            {
                // Returning and assigning the SerializableColor field as a Color relies on
                // implicit conversions between the two types; the same holds for every Color
                // property in this class.
                get { return _DotColorSecondary; }
                set { _DotColorSecondary = value; }
            }

            private SerializableFont _CellsFont;
            /// <summary>
            /// Builds a new 8.25 point bold font on each call, so each default is a separate Font
            /// instance.
            /// </summary>
            internal SerializableFont _GetDefaultCellsFontEx()
            {
                return new SerializableFont(new Font("Microsoft Sans Serif", 8.25f, FontStyle.Bold, GraphicsUnit.Point)); //<-Ok 4 default
            }
            /// <summary>
            /// The serialized face of CellsFont; the null check restores the default font if the
            /// field was set to null, e.g. CellsFontEx = null followed by a read yields a new 8.25
            /// pt bold font.
            /// </summary>
            [Browsable(false)]
            public SerializableFont CellsFontEx
            {
                get
                {
                    if (_CellsFont == null) _CellsFont = _GetDefaultCellsFontEx();
                    return _CellsFont;
                }
                set { _CellsFont = value; }
            }
            [Category("Cells")]
            [XmlIgnore()]
            public Font CellsFont
            {
                // The getter repeats the same lazy default as CellsFontEx, so both faces agree
                // even when the field is null.
                get
                {
                    if (_CellsFont == null) _CellsFont = _GetDefaultCellsFontEx();
                    return _CellsFont;
                }
                // A plain Font from the grid is turned into a SerializableFont with an explicit
                // cast before it is stored in the shared field.
                set { _CellsFont = (SerializableFont)value; }
            }
            /// <summary>
            /// Off by default; the color and gradient bounds below are kept whether or not it is
            /// enabled.
            /// </summary>
            [Category("Cells")]
            public Boolean CellsSfumatoEnabled { get; set; }

            //Color for mono-color sfumate
            private SerializableColor _CellsSfumatoColor;
            /// <summary>
            /// Serialized twin of CellsSfumatoColor; both read and write _CellsSfumatoColor.
            /// </summary>
            [Browsable(false)]
            public SerializableColor CellsSfumatoColorEx
            {
                set { _CellsSfumatoColor = value; }
                get { return _CellsSfumatoColor; }
            }
            [Category("Cells")]
            [XmlIgnore()]
            public Color CellsSfumatoColor
            {
                get { return _CellsSfumatoColor; }
                set { _CellsSfumatoColor = value; }
            }

            /// <summary>
            /// Lower bound of the gradient, 2 by default, paired with CellsSfumatoMaxGrad at 25;
            /// both are stored as given, with no ordering check in this class.
            /// </summary>
            [Category("Cells")]
            public Int32 CellsSfumatoMinGrad { get; set; }
            [Category("Cells")]
            public Int32 CellsSfumatoMaxGrad { get; set; }

            //Rows
            //-------------------------------------

            //Rows: Font
            //-------------------------------------
            private SerializableFont _RowsHeaderFont;
            /// <summary>
            /// Same default as the cell font, but a separate instance built on each call.
            /// </summary>
            internal SerializableFont _GetDefaultRowsHeaderFontEx()
            {
                return new SerializableFont(new Font("Microsoft Sans Serif", 8.25f, FontStyle.Bold, GraphicsUnit.Point)); //<-Ok 4 default
            }
            /// <summary>
            /// Serialized face of the row header font, with the same null-to-default rule as
            /// CellsFontEx.
            /// </summary>
            [Browsable(false)]
            public SerializableFont RowsHeaderFontEx
            {
                get
                {
                    if (_RowsHeaderFont == null) _RowsHeaderFont = _GetDefaultRowsHeaderFontEx();
                    return _RowsHeaderFont;
                }
                set { _RowsHeaderFont = value; }
            }
            [Category("Rows")]
            [XmlIgnore()]
            public Font RowsHeaderFont
            {
                get
                {
                    if (_RowsHeaderFont == null) _RowsHeaderFont = _GetDefaultRowsHeaderFontEx();
                    return _RowsHeaderFont;
                }
                // Stores a grid-supplied Font in the shared field through an explicit
                // SerializableFont cast.
                set { _RowsHeaderFont = (SerializableFont)value; }
            }
            //-------------------------------------

            //Rows: Colore
            //-------------------------------------
            private SerializableColor _RowsHeaderBackColor;
            /// <summary>
            /// Serialized twin of RowsHeaderBackColor, hidden from the grid.
            /// </summary>
            [Browsable(false)]
            public SerializableColor RowsHeaderBackColorEx
            {
                set { _RowsHeaderBackColor = value; }
                get { return _RowsHeaderBackColor; }
            }
            [Category("Rows")]
            [XmlIgnore()]
            public Color RowsHeaderBackColor
            {
                get { return _RowsHeaderBackColor; }
                set { _RowsHeaderBackColor = value; }
            }
            //-------------------------------------

            //Rows: Font Colore
            //-------------------------------------
            private SerializableColor _RowsHeaderForeColor;
            /// <summary>
            /// Serialized twin of RowsHeaderForeColor; both write the same field.
            /// </summary>
            [Browsable(false)]
            public SerializableColor RowsHeaderForeColorEx
            {
                set { _RowsHeaderForeColor = value; }
                get { return _RowsHeaderForeColor; }
            }
            [Category("Rows")]
            [XmlIgnore()]
            public Color RowsHeaderForeColor
            {
                get { return _RowsHeaderForeColor; }
                set { _RowsHeaderForeColor = value; }
            }
            //-------------------------------------

            //Columns
            //-------------------------------------

            //Columns: Font
            //-------------------------------------
            private SerializableFont _ColsHeaderFont;
            /// <summary>
            /// Column header default, again 8.25 point bold and a fresh instance on each call.
            /// </summary>
            internal SerializableFont _GetDefaultColsHeaderFontEx()
            {
                return new SerializableFont(new Font("Microsoft Sans Serif", 8.25f, FontStyle.Bold, GraphicsUnit.Point)); //<-Ok 4 default
            }
            /// <summary>
            /// Serialized face of the column header font; a null field is replaced by the default
            /// on read.
            /// </summary>
            [Browsable(false)]
            public SerializableFont ColsHeaderFontEx
            {
                get
                {
                    if (_ColsHeaderFont == null) _ColsHeaderFont = _GetDefaultColsHeaderFontEx();
                    return _ColsHeaderFont;
                }
                set { _ColsHeaderFont = value; }
            }
            [Category("Columns")]
            [XmlIgnore()]
            public Font ColsHeaderFont
            {
                get
                {
                    if (_ColsHeaderFont == null) _ColsHeaderFont = _GetDefaultColsHeaderFontEx();
                    return _ColsHeaderFont;
                }
                // Converts the grid's Font to SerializableFont before storing it.
                set { _ColsHeaderFont = (SerializableFont)value; }
            }
            //-------------------------------------

            //Columns: Colore
            //-------------------------------------
            private SerializableColor _ColsHeaderBackColor;
            /// <summary>
            /// Serialized twin of ColsHeaderBackColor.
            /// </summary>
            [Browsable(false)]
            public SerializableColor ColsHeaderBackColorEx
            {
                set { _ColsHeaderBackColor = value; }
                get { return _ColsHeaderBackColor; }
            }
            [Category("Columns")]
            [XmlIgnore()]
            public Color ColsHeaderBackColor
            {
                get { return _ColsHeaderBackColor; }
                set { _ColsHeaderBackColor = value; }
            }
            //-------------------------------------

            //Columns: Font Colore
            //-------------------------------------
            private SerializableColor _ColsHeaderForeColor;
            /// <summary>
            /// Serialized twin of ColsHeaderForeColor.
            /// </summary>
            [Browsable(false)]
            public SerializableColor ColsHeaderForeColorEx
            {
                set { _ColsHeaderForeColor = value; }
                get { return _ColsHeaderForeColor; }
            }
            [Category("Columns")]
            [XmlIgnore()]
            public Color ColsHeaderForeColor
            {
                get { return _ColsHeaderForeColor; }
                set { _ColsHeaderForeColor = value; }
            }
            //-------------------------------------


            public event EventHandler CollectionChanged;

            //Costruttore della sottoclasse MapNumericOptions
            public MapNumericOptions()
            {
                // Fills every backing field directly rather than through the properties; the Color
                // constants are converted to SerializableColor on assignment.
                _DotColorSecondary = Color.Red;

                // Fonts are set here as well as lazily in the getters, so a new instance never
                // starts with a null font.
                _CellsFont = _GetDefaultCellsFontEx();
                CellsSfumatoEnabled = false;
                _CellsSfumatoColor = Color.Peru;
                CellsSfumatoMinGrad = 2;
                CellsSfumatoMaxGrad = 25;

                // Row headers default to light yellow background with black text.
                _RowsHeaderFont = _GetDefaultRowsHeaderFontEx();
                _RowsHeaderBackColor = Color.LightYellow;
                _RowsHeaderForeColor = Color.Black;

                // Column headers default to light green background with black text.
                _ColsHeaderFont = _GetDefaultColsHeaderFontEx();
                _ColsHeaderBackColor = Color.LightGreen;
                _ColsHeaderForeColor = Color.Black;
            }

            //MapNumericOptions: Clone
            //-------------------------------------------------------------------------
            public object Clone()
            {
                // Starts from a fresh instance holding the constructor defaults; whatever
                // CopyProperties does not transfer from this object keeps those defaults in the
                // copy.
                MapNumericOptions res = new MapNumericOptions();

                //effettuo una copia completa di ritorno
                global::Reflection.CopyProperties(this, res);

                // The result is always a new MapNumericOptions, never this instance, which is what
                // the outer Clone depends on.
                return res;
            }
        }
        //-------------------------------------------------------------------------
        //Classi incluse FINE
    }
}
