// The library's example: Example IN-IMAGE OUT.png makes the white of an image transparent, turns
// its black red and saves it, then sets a system parameter and reads it back.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using RegToyCs;

class Example
{
	static void Main(string[] args)
	{
		Bitmap b;
		using(Image source=Image.FromFile(args[0]))
			b=new Bitmap(source); // a copy, so the file is closed before out.png is written
		GraphicUtil.MakeTransparent(b,Color.White);
		GraphicUtil.ReplaceColor(b,Color.Black,Color.Red);
		b.Save(args[1],ImageFormat.Png);
		IntPtr name=Marshal.StringToHGlobalUni(args[1]);
		Console.WriteLine("White made transparent, black made red: "+Misc.PtrToStr(name));
		Marshal.FreeHGlobal(name);

		Console.WriteLine("SPI_SETDRAGFULLWINDOWS on: "+Misc.SPISet(0x25,true));
		Console.WriteLine("SPI_GETDRAGFULLWINDOWS: "+Misc.SPIGetBool(0x26));
		Console.WriteLine("SPI_SETFOREGROUNDLOCKTIMEOUT 200000: "+Misc.SPISet(0x2001,200000));
	}
}
