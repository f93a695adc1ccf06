/* Stand-in for user32's SystemParametersInfo, the one Windows call that RegToyCs makes, built by
   RegToyCs.csproj as libuser32.dll.so. It keeps the settings in memory and follows the Windows
   documentation for the actions RegToyCs names and for the BOOL (0x1000-0x103F) and DWORD
   (0x2000-0x203F) ranges; any other action fails and changes nothing. */
#include <stdint.h>

typedef struct { uint32_t cbSize; int32_t iMinAnimate; } ANIMATIONINFO;

static int32_t drag_full_windows, font_smoothing, min_animate;
static uint32_t ranged[2][0x20]; /* [BOOL range, DWORD range][pair of actions] */

int32_t SystemParametersInfo(uint32_t action, uint32_t ui_param, void *pv_param, uint32_t win_ini)
{
	switch (action) {
	case 0x25: drag_full_windows = ui_param != 0; return 1; /* SPI_SETDRAGFULLWINDOWS */
	case 0x26: *(int32_t *)pv_param = drag_full_windows; return 1;
	case 0x4B: font_smoothing = ui_param != 0; return 1; /* SPI_SETFONTSMOOTHING */
	case 0x4A: *(int32_t *)pv_param = font_smoothing; return 1;
	case 0x49: min_animate = ((ANIMATIONINFO *)pv_param)->iMinAnimate; return 1; /* SPI_SETANIMATION */
	case 0x48: ((ANIMATIONINFO *)pv_param)->iMinAnimate = min_animate; return 1;
	}
	if ((action >= 0x1000 && action <= 0x103F) || (action >= 0x2000 && action <= 0x203F)) {
		uint32_t *value = &ranged[action >> 13][(action & 0x3F) >> 1];
		if (action & 1)
			*value = (uint32_t)(uintptr_t)pv_param; /* a SET passes the value itself */
		else
			*(uint32_t *)pv_param = *value;
		return 1;
	}
	return 0;
}
