/*
 * stand-in for the programmer board DLL FTD2JtagSPI.dll, not the real driver.
 *
 * The USB side of the board: every open succeeds (any description or serial), closing,
 * resets and driver reloads do nothing, the driver version is accepted. ProgramDevice
 * keeps the text it writes to the board's EEPROM in board_eeprom.txt beside the exe;
 * OpenDevice_EDP2 gives that text back, or "" if none was written.
 */
#include <stdlib.h>
#include <string.h>
#include "board.h"

EXPORT int16_t directoryB(const char *path)
{
    set_base(path);
    return 0;
}

EXPORT int32_t LoadD2XXDLL(void)
{
    return 0;
}

EXPORT void UnLoadD2XXDLL(void)
{
}

/* 1: the driver version is accepted. */
EXPORT int32_t ChkDLLVer(int32_t version)
{
    return 1;
}

EXPORT int32_t OpenDevice(const char *description, const char *serial, uint32_t clk_div)
{
    return 0;
}

EXPORT int32_t OpenDevice5(const char *description, const char *serial, uint32_t clk_div)
{
    return 0;
}

EXPORT int32_t OpenDevice_EDP(const char *description, const char *serial, uint32_t clk_div)
{
    return 0;
}

/*
 * other is a ByRef BSTR (UTF-16): Mono lays it out as a 4-byte byte count, the text and
 * a 0, allocated with malloc, and frees what it gets back. The one passed in is freed
 * here and replaced by the EEPROM text.
 */
EXPORT int32_t OpenDevice_EDP2(const char *description, const char *serial, uint32_t clk_div,
                               uint16_t **other)
{
    char *p = state("board_eeprom.txt");
    long n, i, o = 0;
    unsigned char *t = load(p, &n);
    uint32_t c;
    char *b = malloc(4 + 4 * n + 2);
    uint16_t *w = (uint16_t *)(b + 4);

    for (i = 0; i < n; i++) {
        c = t[i];
        if (c >= 0xF0 && i + 3 < n) {
            c = (c & 7) << 18 | (t[i + 1] & 0x3F) << 12 | (t[i + 2] & 0x3F) << 6 | (t[i + 3] & 0x3F);
            i += 3;
        } else if (c >= 0xE0 && i + 2 < n) {
            c = (c & 15) << 12 | (t[i + 1] & 0x3F) << 6 | (t[i + 2] & 0x3F);
            i += 2;
        } else if (c >= 0xC0 && i + 1 < n) {
            c = (c & 31) << 6 | (t[i + 1] & 0x3F);
            i += 1;
        }
        if (c >= 0x10000) {
            w[o++] = (uint16_t)(0xD800 + ((c - 0x10000) >> 10));
            w[o++] = (uint16_t)(0xDC00 + ((c - 0x10000) & 0x3FF));
        } else {
            w[o++] = (uint16_t)c;
        }
    }
    w[o] = 0;
    *(uint32_t *)b = (uint32_t)(2 * o);
    free(p);
    free(t);
    if (*other)
        free((char *)*other - 4);
    *other = w;
    return 0;
}

EXPORT int32_t ProgramDevice(const char *description, const char *serial, const char *other)
{
    char *p = state("board_eeprom.txt");
    int r = save(p, other ? other : "", other ? (long)strlen(other) : 0);

    free(p);
    return r;
}

EXPORT uint32_t Reload_Driver(uint16_t vid, uint16_t pid)
{
    return 0;
}

EXPORT void CloseDevice(void)
{
}

EXPORT void CloseDevice2(void)
{
}

EXPORT void CloseDevice3(void)
{
}

EXPORT void ResetXilinx(int32_t time_t1, int32_t time_t2)
{
}
