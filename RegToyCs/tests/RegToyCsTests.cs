/*
 * xUnit tests for the RegToyCs helpers: colour replacement and transparency are checked pixel by
 * pixel, system parameters are set and read back, and a null-terminated UTF-16 string is read from
 * unmanaged memory. The parameter tests change real system settings.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using System.Runtime.InteropServices;
using RegToyCs;
using Xunit;

public class RegToyCsTests
{
	[Fact]
	public void ColoursChangeOnlyOnAnExactArgbMatch()
	{
		Color key = Color.FromArgb(255, 10, 20, 30), faint = Color.FromArgb(128, 10, 20, 30), other = Color.Blue;
		// Index i maps to column i % 3 and row i / 3, so the six pixels fill the 3 by 2 bitmap row
		// by row.
		Color[] pixels = { key, faint, other, other, key, faint };
		var b = new Bitmap(3, 2, PixelFormat.Format32bppArgb);
		for (int i = 0; i < pixels.Length; i++)
			b.SetPixel(i % 3, i / 3, pixels[i]);

		// Key pixels become other first, so MakeTransparent clears them along with the original
		// other pixels. Faint differs only in alpha and stays.
		GraphicUtil.ReplaceColor(b, key, other);
		GraphicUtil.MakeTransparent(b, other);

		int clear = Color.Transparent.ToArgb();
		Assert.Equal(new[] { clear, faint.ToArgb(), clear, clear, clear, faint.ToArgb() },
			pixels.Select((p, i) => b.GetPixel(i % 3, i / 3).ToArgb()));

		// Another format is changed through a 32-bit view; 24 bits keep no alpha, so clear is white.
		var rgb = new Bitmap(3, 2, PixelFormat.Format24bppRgb);
		rgb.SetPixel(2, 1, key);
		GraphicUtil.ReplaceColor(rgb, key, other);
		GraphicUtil.MakeTransparent(rgb, other);
		Assert.Equal(Color.White.ToArgb(), rgb.GetPixel(2, 1).ToArgb());
	}

	// One pair for each way SPISet passes a flag: in uiParam, in an ANIMATIONINFO, as pvParam.
	[Theory]
	[InlineData(0x25, 0x26)]
	[InlineData(0x49, 0x48)]
	[InlineData(0x1003, 0x1002)]
	public void SystemParameterReadsBackWhatWasSet(int set, int get)
	{
		// Setting true and then false leaves each flag off.
		foreach (bool value in new[] { true, false })
		{
			Assert.True(Misc.SPISet(set, value));
			Assert.Equal(value, Misc.SPIGetBool(get));
		}
	}

	[Fact]
	public void NumberSettingIsPassedAsItsValueAndSucceedsOnlyForAKnownAction()
	{
		Assert.True(Misc.SPISet(0x2001, 5));
		// An action the system does not know makes SPISet return false.
		Assert.False(Misc.SPISet(0x7777, 5));
		Assert.True(Misc.SPISet(0x1003, 0));
		Assert.False(Misc.SPIGetBool(0x1002));
	}

	[Fact]
	public void PtrToStrReadsUtf16UpToTheNull()
	{
		// The embedded null must end the read, and the non-ASCII letters check that two-byte
		// characters decode.
		IntPtr p = Marshal.StringToHGlobalUni("Gr\u00fc\u00dfe\0rest");
		try { Assert.Equal("Gr\u00fc\u00dfe", Misc.PtrToStr(p)); }
		finally { Marshal.FreeHGlobal(p); }
	}
}
