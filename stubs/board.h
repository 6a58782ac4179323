/*
 * Shared part of the stand-ins for the programmer board DLLs (PFLASH1.dll, PROM.dll,
 * FTD2JtagSPI.dll), not the real driver. Compiled into each of the three libraries.
 *
 * Strings: a Declare's ByVal String is marshalled by Mono as VBByRefStr, which Mono
 * passes as a UTF-8 char* even for Declare Unicode (checked with Mono 6.8), so names
 * arrive here as char*. File names from the program use "\" and are relative to the
 * folder given to directory(), directoryB() or DirectoryPROM() at start-up; the
 * board's and the chips' memory is kept in files in that same folder (see README.md).
 */
#ifndef BOARD_H
#define BOARD_H

#include <stdint.h>

#define EXPORT __attribute__((visibility("default")))

/* Remembers the folder beside the exe (state files and relative names go there). */
void set_base(const char *path);
/* A file name from the program as a malloc'd local path, or NULL when empty. */
char *to_path(const char *name);
/* malloc'd path of a state file beside the exe. */
char *state(const char *name);
/* Whole file, malloc'd (at least one byte); NULL and *n = 0 when it can't be read. */
unsigned char *load(const char *path, long *n);
/* Writes n bytes; 0 on success. */
int save(const char *path, const void *buf, long n);
/* Writes exactly n bytes: mem[0..len) and then 0xFF; 0 on success. */
int save_padded(const char *path, const unsigned char *mem, long len, long n);

#endif
