// Strongly typed access to My\Resources.resx: the skin's title bar, border, corner and button images.
namespace Skinner.My.Resources
{
    using System.Drawing;
    using System.Globalization;
    using System.Resources;

    internal static class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new ResourceManager("Skinner.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static CultureInfo Culture { get; set; }

        internal static Bitmap ttlebar
        {
            get { return (Bitmap)ResourceManager.GetObject("ttlebar", Culture); }
        }

        internal static Bitmap icon
        {
            get { return (Bitmap)ResourceManager.GetObject("icon", Culture); }
        }

        internal static Bitmap closeup
        {
            get { return (Bitmap)ResourceManager.GetObject("closeup", Culture); }
        }

        internal static Bitmap closedn
        {
            get { return (Bitmap)ResourceManager.GetObject("closedn", Culture); }
        }

        internal static Bitmap minup
        {
            get { return (Bitmap)ResourceManager.GetObject("minup", Culture); }
        }

        internal static Bitmap mindn
        {
            get { return (Bitmap)ResourceManager.GetObject("mindn", Culture); }
        }

        internal static Bitmap righttpcrnr
        {
            get { return (Bitmap)ResourceManager.GetObject("righttpcrnr", Culture); }
        }

        internal static Bitmap rightdncrnr
        {
            get { return (Bitmap)ResourceManager.GetObject("rightdncrnr", Culture); }
        }

        internal static Bitmap leftbrdr
        {
            get { return (Bitmap)ResourceManager.GetObject("leftbrdr", Culture); }
        }

        internal static Bitmap rightbrdr
        {
            get { return (Bitmap)ResourceManager.GetObject("rightbrdr", Culture); }
        }

        internal static Bitmap downbrdr
        {
            get { return (Bitmap)ResourceManager.GetObject("downbrdr", Culture); }
        }

        internal static Bitmap leftdncrnr
        {
            get { return (Bitmap)ResourceManager.GetObject("leftdncrnr", Culture); }
        }
    }
}
