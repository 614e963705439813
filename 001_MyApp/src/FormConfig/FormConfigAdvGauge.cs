using System;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Xml.Serialization;

using CommonLib;
using CommonLib.Collections;
using CommonLib.EditorsUI;
using CommonLib.TypeConverters;

namespace MyApp.FormConfig
{
    /// <summary>
    /// Classe di configurazione per le finestre di tipo AdvGauge
    /// </summary>
    [Serializable]
    public class FormConfigAdvGauge : FormConfigBase
    {
        /// <summary>Texts of the gauge's window menu: options, copy and paste of the whole style.</summary>
        public const string form_text_style_menu_item = "Options...";
        public const string form_text_copy_all_style = "Copy All Style";
        public const string form_text_paste_all_style = "Paste All Style";

        //Proprietà di FormConfigAdvGauge: INIZIO
        //-------------------------------------------------------------------------

        /// <summary>
        /// Opzioni di visualizzazione dei dati
        /// </summary>
        private AdvGaugeOptions _CurrentAdvGaugeOptions;
        /// <summary>
        /// Never returns null: a missing options object is replaced here by a fresh instance, which
        /// starts with angles 49 and -229.
        /// </summary>
        public AdvGaugeOptions CurrentAdvGaugeOptions
        {
            get 
            {
                if (_CurrentAdvGaugeOptions == null) _CurrentAdvGaugeOptions = new AdvGaugeOptions();
                return _CurrentAdvGaugeOptions; 
            }
            set { _CurrentAdvGaugeOptions = value; }
        }
        //-------------------------------------------------------------------------

        public static MenuInfo MyMenuInfo = new MenuInfo("Adv Gauge");

        //-------------------------------------------------------------------------
        //Proprietà di FormConfigAdvGauge: FINE

        //Costanti private e protette: INIZIO 
        //-------------------------------------------------------------------------
        protected const string _DEFAULT_TITLE = "Adv Gauge";
        //-------------------------------------------------------------------------
        //Costanti private e protette: FINE

        //Costruttori di FormConfigAdvGauge: INIZIO
        //-------------------------------------------------------------------------
        /// <summary>
        /// costruttore di FormConfigAdvGauge
        /// </summary>
        public FormConfigAdvGauge()
            : base() { }

        /// <summary>
        /// costruttore di FormConfigAdvGauge 2, con identificazione di un id pagina e di un id form
        /// </summary>
        /// <param name="form_id">Id della form</param>
        /// <param name="page_key">Chiave pagina MeasureDefinition</param>
        /// <param name="p_container_width">Larghezza del contenitore</param>
        public FormConfigAdvGauge(int form_id, string page_key, int p_container_width)
            : base(form_id, page_key, p_container_width)
        {
            // Only this constructor sets the default title. The parameterless one leaves Title as
            // the base class sets it.
            Title = _DEFAULT_TITLE;

            //Creo nuovi oggetti
            CurrentAdvGaugeOptions = new AdvGaugeOptions();
        }
        //-------------------------------------------------------------------------
        //Costruttori di FormConfigAdvGauge: FINE

        //Metodi di FormConfigAdvGauge: INIZIO
        //-------------------------------------------------------------------------

        //Clone: INIZIO
        //-------------------------------------------------------------------------
        public override object Clone()
        {
            // The base clone supplies the shared settings. The gauge options are then replaced so
            // that the copy never shares the same options instance with this one.
            FormConfigAdvGauge res = (FormConfigAdvGauge)base.Clone();

            //effettuo una copia completa di ritorno
            res.CurrentAdvGaugeOptions = (AdvGaugeOptions)this.CurrentAdvGaugeOptions.Clone();

            return res;
        }
        //-------------------------------------------------------------------------
        //Clone: FINE
        //-------------------------------------------------------------------------
        //-------------------------------------------------------------------------
        //Metodi di FormConfigAdvGauge: FINE

        //Classi incluse INIZIO
        //-------------------------------------------------------------------------
        [Serializable]
        public class AdvGaugeOptions : _AdvGaugeOptions, ICloneable, IFormConfigOptions
        {
            public event EventHandler CollectionChanged;

            public AdvGaugeOptions()
            {
                // Default sweep from 49 to -229, a span of 278 between start and stop.
                this.StartAngle = 49;
                this.StopAngle = -229;
            }

            public object Clone()
            {
                // The copy starts with the default angles from the constructor before the
                // properties of this instance are copied onto it.
                AdvGaugeOptions res = new AdvGaugeOptions();

                //effettuo una copia completa di ritorno
                global::Reflection.CopyProperties(this, res);

                return res;
            }

        }
        //-------------------------------------------------------------------------
        //Classi incluse FINE
    }
}
