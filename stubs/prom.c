/*
 * stand-in for the programmer board DLL PROM.dll, not the real driver.
 *
 * XilinxPROM "loads" the programmer's logic file: 0 when the file (a name relative to
 * the folder given to DirectoryPROM, "\" allowed) can be read, 1 when it cannot.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include "board.h"

EXPORT int16_t DirectoryPROM(const char *path)
{
    set_base(path);
    return 0;
}

EXPORT int32_t XilinxPROM(const char *file, int32_t channel)
{
    char *p = to_path(file);
    FILE *f = p ? fopen(p, "rb") : NULL;

    free(p);
    if (!f)
        return 1;
    fclose(f);
    /* the board now runs this logic (the SLP board's item 9 answers by it) */
    p = state("board_slp_logic.txt");
    save(p, file, strlen(file) + 1);
    free(p);
    return 0;
}
