/*
 * Reads and writes Windows system settings through SystemParametersInfo, choosing by action code
 * where the value travels. Reads return nonzero as true. Writes carry the value in uiParam, as the
 * pointer argument itself, or inside an ANIMATIONINFO struct, and pass 2 as the last argument.
 */
using System;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Drawing.Imaging;
using Microsoft.Win32;

namespace RegToyCs
{
	public class Misc
	{
		[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
		private struct ANIMATIONINFO
		{
			//UINT cbSize
			public Int32 Size;
			//int iMinAnimate
			public Int32 MinAnimate;
		}

		[DllImport("user32.dll", CharSet=CharSet.Auto)]
		private unsafe static extern bool SystemParametersInfo(uint Action, uint uiParam,void *pvParam,int WinIni);

		public unsafe static bool SPIGetBool(int Action)
		{
			if(Action!=0x48)//SPI_GETANIMATION 
			{
				int Ret;
				SystemParametersInfo((uint)Action,0,&Ret,0);
				return Ret!=0;
			}
			else
			{
				ANIMATIONINFO AI=new ANIMATIONINFO();
				// The struct holds two Int32 fields, so Size is 8; it must be set before the call.
				AI.Size=Marshal.SizeOf(AI);
				SystemParametersInfo((uint)Action,(uint)Marshal.SizeOf(AI),&AI,2);
				return AI.MinAnimate!=0;
			}
		}

		public unsafe static bool SPISet(int Action,bool Value)
		{
			switch(Action)
			{
				case 0x25://SPI_SETDRAGFULLWINDOWS
				case 0x4B://SPI_SETFONTSMOOTHING
				{
					uint v=0;
					if(Value)
						v=1;
					return SystemParametersInfo((uint)Action,v,null,2);
				}

				case 0x49://SPI_SETANIMATION
				{
					ANIMATIONINFO AI=new ANIMATIONINFO();
					AI.Size=Marshal.SizeOf(AI);
					if(Value)
						AI.MinAnimate=1;
					else
						AI.MinAnimate=0;
					return SystemParametersInfo((uint)Action,(uint)Marshal.SizeOf(AI),&AI,2);
				}
				default:
				{
					uint v=0;
					if(Value)
						v=1;
					// The 0 or 1 is cast to a pointer and passed as the value itself, not as an
					// address.
					return SystemParametersInfo((uint)Action,0,(void*)v,2);
				}
			}
		}

		public unsafe static bool SPISet(int Action,int Value)
		{
			return SystemParametersInfo((uint)Action,0,(void*)Value,2);
		}

		public unsafe static string PtrToStr(IntPtr P)
		{
			// Copies characters from P up to the first null character.
			return new string((char*)P);
		}
	}
}
