/*
 * Holds a window's size, position, colours, border padding and display flags as a serializable
 * settings object laid out for a PropertyGrid. Category groups each property in the grid, and
 * DisplayName shows the colour properties without their trailing underscore. NotifyParentProperty
 * lets an edit refresh a parent entry. WindowOptionsForm takes an instance through
 * IFormConfigOptions, shows it in its grid and listens to CollectionChanged.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

using CommonLib;

namespace MyApp.FormConfig
{
    [Serializable]
    public class FormConfigCommonProperties : ICloneable, IFormConfigCommonProperties, IFormConfigOptions
    {
        [Category("General")]
        [NotifyParentProperty(true)]
        public SizeF Size
        {
            get;
            set;
        }

        [Category("General")]
        [NotifyParentProperty(true)]
        [TypeConverter(typeof(PointFConverter))]
        public PointF Location
        {
            get;
            set;
        }

        [Category("Aspect")]
        [DisplayName("TitleForeColor")]
        [NotifyParentProperty(true)]
        public Color TitleForeColor_
        {
            get;
            set;
        }

        [Category("Aspect")]
        [DisplayName("TitleBackColor")]
        [NotifyParentProperty(true)]
        public Color TitleBackColor_
        {
            get;
            set;
        }

        [Category("Aspect")]
        [DisplayName("BorderColor")]
        [NotifyParentProperty(true)]
        public Color BorderColor_
        {
            get;
            set;
        }

        /// <summary>
        /// Padding lets each side of the border have its own thickness, and the grid edits it as
        /// All, Left, Top, Right and Bottom.
        /// </summary>
        [Category("Aspect")]
        [DisplayName("BorderSize")]
        [NotifyParentProperty(true)]
        public Padding BorderSize
        {
            get;
            set;
        }

        [Category("Options")]
        [NotifyParentProperty(true)]
        public bool HideWindowId
        {
            get;
            set;
        }

        [Category("Options")]
        [NotifyParentProperty(true)]
        public bool HideCloseButton
        {
            get;
            set;
        }

        [Category("Options")]
        [NotifyParentProperty(true)]
        public bool HideResizeDot
        {
            get;
            set;
        }

        [Category("Options")]
        [NotifyParentProperty(true)]
        public bool HideTitleUnit
        {
            get;
            set;
        }

        /// <summary>
        /// Browsable(false) keeps this flag out of the grid, so only code sets it and a user in
        /// WindowOptionsForm never sees it; NoScroll below is hidden the same way.
        /// </summary>
        [Category("Options")]
        [NotifyParentProperty(true)]
        [Browsable(false)]
        public bool Marked
        {
            get;
            set;
        }

        [Category("Options")]
        [NotifyParentProperty(true)]
        [Browsable(false)]
        public bool NoScroll
        {
            get;
            set;
        }

        public FormConfigCommonProperties()
        {

        }

        /// <summary>
        /// WindowOptionsForm subscribes here and answers each raise by firing its own
        /// OptionsChanged with the whole settings object.
        /// </summary>
        public event EventHandler CollectionChanged;

        /// <summary>
        /// Builds a new instance with the parameterless constructor and has
        /// Reflection.CopyProperties copy this object's property values onto it. The copy includes
        /// Marked and NoScroll, since hiding them from the grid does not stop them being copied.
        /// </summary>
        public object Clone()
        {
            var clone = new FormConfigCommonProperties();

            Reflection.CopyProperties(this, clone, null);
            return clone;
        }

    }
}
