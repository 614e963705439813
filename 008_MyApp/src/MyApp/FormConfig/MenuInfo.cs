/*
 * Describes a menu entry by its text, whether it is shown and an optional image. Every setter is
 * private, so these values are fixed once a constructor has run.
 */
using System.Drawing;
using System.Windows.Forms;

namespace MyApp.FormConfig
{
    public class MenuInfo
    {
        private string text;
        private bool visible;
        private Image image;

        public string Text
        {
            get
            {
                return text;
            }
            private set
            {
                text = value;
            }
        }
        public bool Visible
        {
            get
            {
                return visible;
            }
            private set
            {
                visible = value;
            }
        }
        public Image Image
        {
            get
            {
                return image;
            }
            private set
            {
                image = value;
            }
        }
        /// <summary>
        /// With no arguments the entry is hidden, has empty text and has no image.
        /// </summary>
        public MenuInfo()
        {
            Text = "";
            Visible = false;
            Image = null;
        }
        /// <summary>
        /// Any entry built from a text alone is visible, and Image stays null.
        /// </summary>
        public MenuInfo(string text)
        {
            Text = text;
            Visible = true;
        }
        public MenuInfo(string text, Image image)
        {
            Text = text;
            Visible = true;
            Image = image;
        }
        /// <summary>
        /// Only this overload can build an entry that has text but is hidden.
        /// </summary>
        public MenuInfo(string text, bool visible, Image image)
        {
            Text = text;
            Visible = visible;
            Image = image;
        }
    }
}
