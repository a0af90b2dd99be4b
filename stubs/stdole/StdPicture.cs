// Stand-in for the OLE picture object that IPictureDisp stands for (Windows COM, not to be had
// here): it holds the picture's image. The add-in makes one where Mono's AxHost cannot make an
// OLE picture (GetIPictureDispFromPicture is not implemented there).
using System.Drawing;

namespace stdole
{
    public class StdPicture : IPictureDisp
    {
        public StdPicture(Image image) { Image = image; }

        public Image Image { get; }
    }
}
