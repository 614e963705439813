using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using CommonLib;

namespace CommonLib
{
    /// <summary>
    /// This is an abstract base: derived controls do the drawing. This class holds the scale range,
    /// the clamped reading, the peak hold, ticks, angles and labels, and invalidates on every
    /// change.
    /// </summary>
    [DefaultProperty("Value")]
    [DefaultEvent("ValueChanged")]
    [Description("Base class for meters")]
    [ToolboxBitmap(typeof(MaxMeters), "CommonLib.Resources.max_meters_icon")]
    public abstract class MaxMeters : Control
    {
        #region Proprietà Designer
        //colore proprietà aggiunta in seguito quindi mantenuta all'interno di MaxMeters
        [Browsable(true), DefaultValue(typeof(Color), "Gray"), Description("Gets or sets the color of the value / description text."), Category("Layout")]
        public System.Drawing.Color TextColor
        {
            get { return textColor; }
            set
            {
                textColor = value;
                Invalidate();
            }
        }
        //Enable background color change
        public bool EnableChangeBackColor
        {
            get { return enableChangeBackColor; }
            set
            {
                enableChangeBackColor = value;
                Invalidate();
            }
        }

        //Soglia cambio backcolor winforms
        public float ThChangeBackColor
        {
            get { return thChangeBackColor; }
            set
            {
                thChangeBackColor = value;
                Invalidate();
            }
        }
        //Colore value StoreMax
        public System.Drawing.Color StoreMaxArrowColor
        {
            get { return storeMaxArrowColor; }
            set
            {
                storeMaxArrowColor = value;
                Invalidate();
            }
        }
        #endregion Proprietà Designer
        
        #region Campi
        //proprietà assegnabili da designer
        //colore del value e della descrizione
        System.Drawing.Color textColor;
        //cambio colore di sfondo
        bool enableChangeBackColor;
        float thChangeBackColor;
        //colore della freccia dello StoreMax
        System.Drawing.Color storeMaxArrowColor = System.Drawing.Color.Red;
        //proprietà non assegnabili da designer
        //numero barre
        int numBars = 11;
        //numero sotto barre
        int numSubBars = 4;
        //valori da assegnare alla barra di progresso
        float maxi;
        float mini = 0f;
        //angolazione iniziale e finale
        int startAngle = 150;
        int stopAngle = 30;
        //stringa di descrizione e unità
        string unit = "";
        string format = "0.00";
        string description = "";
        //Store on/off
        bool storeMax;
        //Valore del max in qualsiasi momento
        int storetime = 0;
        //valore del temporaneo realtime
        float value;
        //valore del valore di ritorno di una funzione
        float realValue;
        //valore del maximum mantenuto in memoria
        float storedMax;

        #endregion Campi

        #region Implementazione di Eventi
        /// <summary>
        /// Each of these fires on every set of its property, even when the new value equals the old
        /// one. StoredMaxChanged is raised only from the Value setter.
        /// </summary>
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), Category("Property Changed")]
        public event EventHandler NumBarsChanged;
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), Category("Property Changed")]
        public event EventHandler NumSubBarsChanged;
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), Category("Property Changed")]
        public event EventHandler MinChanged;
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), Category("Property Changed")]
        public event EventHandler MaxChanged;
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), Category("Property Changed")]
        public event EventHandler StoredMaxChanged;
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always), Category("Property Changed")]
        public event EventHandler ValueChanged;

        #endregion Implementazione di Eventi

        #region Proprietà Pubbliche

        //Number of Bars
        [Browsable(true), Description("Numero di barre grandi da far vedere fra min e max."), Category("Layout"), DefaultValue(11)]
        public int NumBars
        {
            get { return numBars; }
            set 
            { 
                // There is no range check, so zero or negative counts are stored as given.
                numBars = value;
                if (NumBarsChanged != null)
                    NumBarsChanged(this, new EventArgs());                
                Invalidate(); 
            }
        }

        //Number of SubBars
        [Browsable(true), Description("Numero di sotto barre da far vedere fra 2 barre grandi."), Category("Layout"), DefaultValue(4)]
        public int NumSubBars
        {
            get { return numSubBars; }
            set 
            { 
                numSubBars = value;
                if (NumSubBarsChanged != null)
                    NumSubBarsChanged(this, new EventArgs());
                Invalidate(); 
            }
        }

        //valore massimo da assegnare alla barra di progresso
        [Browsable(true), Description("Gets or sets the max value."), Category("Layout"), DefaultValue(100)]
        public float Max
        {
            get { return maxi; }
            set
            {
                maxi = (value < mini) ? (mini) : value;
                if (MaxChanged != null)
                    MaxChanged(this, new EventArgs());
                Invalidate();
            }
        }

        //valore minimo da assegnare alla barra di progresso
        [Browsable(true), Description("Gets or sets the min value."), Category("Layout"), DefaultValue(0)]
        public float Min
        {
            get { return mini; }
            set
            {
                mini = (value > maxi) ? (maxi) : value;
                if (MinChanged != null)
                    MinChanged(this, new EventArgs());
                Invalidate();
            }
        }

        //Store on/off must designer
        [Browsable(true), Description("Gets or sets a value indicating whether to store the max value."), Category("Layout"), DefaultValue(true)]
        public bool StoreMax
        {
            get { return storeMax; }
            set 
            { 
                storeMax = value;
                storetime = 0;
                Invalidate(); 
            }
        }

        //Descrizione e unita da visualizzare sul componente
        //I cambiamenti sul title , i titoli devono avere la possibilità di diventare localizzabili
        //Devono avere la possibilità di contenere un carattere speciale non causando errore di rendering sul designer
        [Browsable(true), Description("Gets or sets the description."), Category("Layout"), DefaultValue(""), Localizable(true)]
        public string TextDescription
        {
            get { return description; }
            set { description = value; Invalidate(); }
        }
        [Browsable(true), Description("Gets or sets the description."), Category("Layout"), DefaultValue(""), Localizable(true)]
        public string TextUnit
        {
            get { return unit; }
            set { unit = value; Invalidate(); }
        }

        //Formato numerico con il quale stampare la misura
        [Browsable(true), Description("Gets or sets the format string for the text."), Category("Layout"), DefaultValue("0.00"), Localizable(true)]
        public string Formato
        {
            // This is a .NET custom numeric format string. The default "0.00" renders 3.14159 as
            // "3.14".
            get { return format; }
            set { format = value; Invalidate(); }
        }

        //Start Angle definisce la posizione da cui il grafico partirà, l'angolo di partenza
        [Browsable(true), Description("Gets or sets the layout start (degrees)."), Category("Layout"), DefaultValue(150)]
        public int StartAngle
        {
            get { return startAngle; }
            set
            {
                //limitato superiormente a 180°
                startAngle = (value > 180) ? 180 : value;
                Invalidate();
            }
        }

        //Angolo di stop, termine del grafico
        [Browsable(true), Description("Gets or sets the layout stop (degrees)."), Category("Layout"), DefaultValue(30)]
        public int StopAngle
        {
            get { return stopAngle; }
            set
            {
                // StopAngle has the same 180 cap as StartAngle, with no lower bound, so negative
                // angles are kept.
                stopAngle = (value > 180) ? 180 : value;
                Invalidate();
            }
        }

        [Browsable(true), Description("Gets or sets the stored max."), Category("Layout"), DefaultValue(0)]
        public float StoredMax
        {
            get { return storedMax; }
            set 
            {
                // The stored peak is clamped to the scale and then raised to at least the current
                // Value, so it never sits below the needle. With Min 0, Max 1000 and Value 300,
                // setting 50 stores 300 and setting 1500 stores 1000. Unlike Value, this setter
                // raises no StoredMaxChanged.
                value = (value < mini) ? mini : value;
                value = (value > maxi) ? maxi : value;
                storedMax = (value < Value) ? Value : value;

                Invalidate(); 
            }
        }

        //Valore di lettura realtime e storedValue
        [Browsable(true), Description("Gets or sets the value."), Category("Layout"), DefaultValue(0)]
        public float Value
        {
            get { return value; }
            set
            {
                //prima conversione
                RealValue = value;

                // RealValue and RealValueToPrint take the reading before it is clamped, while the
                // field below keeps the clamped one. Derived classes can print an out-of-range
                // reading while the needle stays on the scale. With Min 0 and Max 1000, setting
                // 1200 leaves RealValue and RealValueToPrint at 1200 and Value at 1000.
                float RealValueToConvert = RealValue;

                //seconda conversione
                RealValueToPrint = RealValueToConvert;

                //limitatore inferiore o valore fisso che dir si voglia
                value = (value < mini) ? mini : ((value > maxi) ? maxi : value);

                // The parameter "value" hides the field of the same name, so "this." is required
                // to store it.
                this.value = value;

                //considerazioni sullo storedMax
                if (value > storedMax && StoreMax)
                {
                    // The peak only ever rises here, and only while StoreMax is on.
                    // StoredMaxChanged fires only when a new peak is taken, and always before
                    // ValueChanged.
                    storetime = 0;
                    storedMax = value;

                    // Ulteriore implementazione di evento, questo col metodo accessibile in classe magari
                    if (StoredMaxChanged != null)
                        StoredMaxChanged(this, new EventArgs());

                }
                //implementazione evento classe derivata
                if (ValueChanged != null)
                    ValueChanged(this, new EventArgs());

                // This only queues a repaint. The handlers above have already run synchronously,
                // so a repaint shows any changes they made.
                this.Invalidate();
            }
        }

        //we show it from base text property
        [Browsable(false)]
        public override string Text
        {
            // Text is hidden from the property grid only and still behaves as base.Text;
            // TextDescription and TextUnit carry the shown labels.
            get { return base.Text; }
            set { base.Text = value; }
        }

        //Realvalue gli serve solo per impostare il value senza azionare le conversioni
        //di Value
        public float RealValue
        {
            // Setting RealValue directly does not clamp, raise events or repaint; only the Value
            // setter does that.
            get { return realValue; }
            set { realValue = value; }
        }

        //il cuore della nuova architettura sta nella proprietà RealValueToPrint, questa sta soprattutto nel cuore della classe derivata
        public float RealValueToPrint { get; set; }

        #endregion Proprietà Pubbliche

        #region Costruttori

        //protected, solo i figli potranno chiamarlo
        protected MaxMeters()
        {
            // Defaults are applied through the public setters, so they are clamped, raise events
            // and invalidate like any later change. No handler can be attached yet while the
            // constructor runs.
            MaxMeters_Initialize();
        }
        #endregion Costruttori

        #region Metodi
        private void MaxMeters_Initialize()
        {
            this.Name = "MaxMeters";
            Max = 1000f;
            Min = 0f;
            StartAngle = 150;
            StopAngle = 30;
            this.TextDescription = "";
            this.TextUnit = "";
            this.StoreMax = true;
            // This runs after Max, Min and StoreMax are set, so the peak starts at the bottom of
            // the final scale.
            this.StoredMax = Min;
        }

        #endregion Metodi
    }
}
