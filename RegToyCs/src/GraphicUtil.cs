using System.Drawing;
using System.Drawing.Imaging;

namespace RegToyCs
{
	public class GraphicUtil
	{
		public unsafe static void MakeTransparent(Bitmap B,Color TransparentKey)
		{
			BitmapData BD;
			BD=B.LockBits(new Rectangle(0,0,B.Width,B.Height),
				ImageLockMode.ReadWrite,PixelFormat.Format32bppArgb);
			int SrcColor=TransparentKey.ToArgb();
			int DestColor=Color.Transparent.ToArgb();
			// The bits are locked as 32-bit ARGB whatever the bitmap's own format, so each pixel is
			// one int and the rows have no padding.
			int Total=B.Width*B.Height;
			int *BD_Scan0=(int *)BD.Scan0;

			int x;
			for(x=0; x<Total; x++)
			{
				// Only exact ARGB matches, alpha included, are changed.
				if(BD_Scan0[x]==SrcColor)
					BD_Scan0[x]=DestColor;
			}
			
			B.UnlockBits(BD);
		}

		public unsafe static void ReplaceColor(Bitmap B,Color OldColor,Color NewColor)
		{
			BitmapData BD;
			BD=B.LockBits(new Rectangle(0,0,B.Width,B.Height),
				ImageLockMode.ReadWrite,PixelFormat.Format32bppArgb);
			int OldC=OldColor.ToArgb();
			int NewC=NewColor.ToArgb();
			int Total=B.Width*B.Height;
			int *BD_Scan0=(int *)BD.Scan0;

			for(int x=0; x<Total; x++)
			{
				if(BD_Scan0[x]==OldC)
					BD_Scan0[x]=NewC;
			}
			
			B.UnlockBits(BD);
		}
	}
}
