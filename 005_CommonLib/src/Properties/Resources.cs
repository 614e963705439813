using System.Drawing;
using System.IO;
using System.Resources;

namespace CommonLib.Properties
{
    /// <summary>
    /// The images of Resources.resx (blank placeholders): awu is the help icon of MaxLabelPlus,
    /// aww the texture of the meter bars.
    /// </summary>
    internal static class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new ResourceManager("CommonLib.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static Icon awu
        {
            get { return new Icon(new MemoryStream((byte[])ResourceManager.GetObject("awu"))); }
        }

        internal static Image aww
        {
            get { return Image.FromStream(new MemoryStream((byte[])ResourceManager.GetObject("aww"))); }
        }
    }
}
