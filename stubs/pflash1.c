/*
 * stand-in for the programmer board DLL PFLASH1.dll, not the real driver.
 *
 * Plain board: each command keeps what it sends in files beside the exe and gives it
 * back on reads, so a later command, run or process sees it. Returns 0 for success,
 * 1 for a command it does not know or a source file it cannot read. No timing, no
 * invented results. State files (see README.md):
 *   board_slp.bin            memory of the SLP board (item 7 writes it, 12/14 read it)
 *   board_slp_custom.bin     customer image sent with item 13
 *   board_slp_chipNN.bin     chip on port NN (1..10), programmed by item 10/13
 *   board_edp_chip.bin/.info chip behind the usb2 calls (EDP2 target, EDP3 controller)
 *   board_edp3_chip.bin/.info chip behind hardware_settings_usb3_01 items 21..26
 *   board_edp3_slave.bin     slave chip of items 33/34
 *   board_edp3_itemNN.bin    last payload of the controller commands 28, 29, 31, 32, 35
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include "board.h"

#define PORTS 10  /* SLP board ports; settings bytes 16..25 are 0 for each port in use */
#define INFO 72   /* info block, usb2 layout; usb3 gives the same block from byte 2 */

static unsigned char *load_state(const char *name, long *n)
{
    char *p = state(name);
    unsigned char *b = load(p, n);

    free(p);
    return b;
}

static int save_state(const char *name, const void *buf, long n)
{
    char *p = state(name);
    int r = save(p, buf, n);

    free(p);
    return r;
}

EXPORT int16_t directory(const char *path)
{
    set_base(path);
    return 0;
}

/* Option 1 gives the low byte, option 2 the high byte. */
EXPORT uint8_t extract_byte_from_integer(int16_t value, int16_t option)
{
    if (option == 1)
        return (uint8_t)(value & 0xFF);
    if (option == 2)
        return (uint8_t)((uint16_t)value >> 8);
    return 0;
}

/*
 * SLP board. 7: src is written to the board from byte 0 (the rest is kept) and echoed
 * to des. 12, 14: des = board bytes 0..len(src), FF past its end. 10, 13: each port in
 * use gets a copy of the board (13 also keeps src as the customer image); 11 compares
 * them. 10, 11 and 13 write 30 bytes to des: byte 3*(port-1) is 1 for a port programmed
 * or matching. 9: des = 10 records of 6 bytes, model, version and checksum of each
 * port's chip (bytes 0..5 of its image, high byte first there), low byte first; FF for
 * a port without a chip; then the ten trim words (bytes 6..7 of each image, as they are
 * there), except under the customer-info logic (XilinxPROM of 0x00000880): 60 bytes.
 */
static uint32_t slp(int item, const char *src, const char *des)
{
    char *s = to_path(src), *d = to_path(des), name[32];
    long n, bn, cn, i;
    unsigned char *in = load(s, &n), *board = load_state("board_slp.bin", &bn), *chip;
    unsigned char out[80];
    uint32_t r = 0;
    int p;

    switch (item) {
    case 7:
        if (!in) {
            r = 1;
            break;
        }
        if (bn < n) {
            board = realloc(board, n);
            bn = n;
        }
        memcpy(board, in, n);
        r = save_state("board_slp.bin", board, bn) || save(d, in, n);
        break;
    case 12:
    case 14:
        r = !in || save_padded(d, board, bn, n);
        break;
    case 10:
    case 11:
    case 13:
        if (item == 13 && (!in || save_state("board_slp_custom.bin", in, n))) {
            r = 1;
            break;
        }
        memset(out, 0, 30);
        for (p = 0; p < PORTS; p++) {
            if (16 + p >= bn || board[16 + p] != 0)
                continue;
            sprintf(name, "board_slp_chip%02d.bin", p + 1);
            if (item == 11) {
                chip = load_state(name, &cn);
                out[3 * p] = chip && cn == bn && !memcmp(chip, board, bn);
                free(chip);
            } else {
                r |= save_state(name, board, bn);
                out[3 * p] = 1;
            }
        }
        if (!r && d)
            r = save(d, out, 30);
        break;
    case 9:
        memset(out, 0xFF, 80);
        for (p = 0; p < PORTS; p++) {
            sprintf(name, "board_slp_chip%02d.bin", p + 1);
            chip = load_state(name, &cn);
            for (i = 0; i < 6 && i + 1 < cn; i += 2) {
                out[6 * p + i] = chip[i + 1];
                out[6 * p + i + 1] = chip[i];
            }
            if (cn > 7)
                memcpy(out + 60 + 2 * p, chip + 6, 2);
            free(chip);
        }
        /* The customer-info logic (SettingFile 0x00000880, Run_CustInfo) answers the 60 bytes
         * of the records; a device's own logic (the auto flow, /SLPC) adds the ten trim words. */
        chip = load_state("board_slp_logic.txt", &cn);
        r = save(d, out, chip && strstr((char *)chip, "0x00000880") ? 60 : 80);
        free(chip);
        break;
    default:
        r = 1;
    }
    free(s);
    free(d);
    free(in);
    free(board);
    return r;
}

/* The 72-byte info block kept in the state file inf; a blank chip where the file is missing
 * or short: lock = unlocked, FF from byte 8 to 22. */
static unsigned char *load_info(const char *inf, int unlocked)
{
    long cn;
    unsigned char *c = load_state(inf, &cn), *info = calloc(1, INFO);

    info[4] = unlocked;
    memset(info + 8, 0xFF, 15);
    if (c)
        memcpy(info, c, cn < INFO ? cn : INFO);
    free(c);
    return info;
}

/*
 * Chip behind an EDP board: <chip>.bin is its memory, <chip>.info its 72-byte info
 * block: [1..2] family, [3] product, [5..7] size (never set by a command: 0 unless
 * written into the file), [4] lock status, [8..15] model, version, checksum, trim (low
 * byte first), [16..] more customer bytes. A blank chip reads lock = unlocked, FF from
 * byte 8 to 22. A chip whose product code has one lock (F2SCN, F2SEN) is unlocked at 0x03. op 1 erase+write: memory = src, lock unlocked. 2 erase: memory = FF
 * for len(src), lock unlocked, des (if any) = that memory. 3 info: des = the block (usb3:
 * 64 bytes from byte 2). 4 lock: status = command.tmp byte 2 with its nibbles swapped,
 * masked by "unlocked" (0x33: program and data lock, 0x03: one lock). 5 read: des =
 * memory bytes 0..len(src), FF past its end. 6 customer info: usb2 takes command.tmp
 * bytes 3.. into [8..]; usb3 takes byte 3 into [8] and src into [9..].
 */
static uint32_t edp(const char *chip, int op, const char *src, const char *des,
                    int unlocked, int usb3)
{
    char mem[64], inf[64];
    char *s = to_path(src), *d = to_path(des);
    long n, k, cn, i;
    unsigned char *in = load(s, &n), *cmd, *info, *c;
    uint32_t r = 0;

    snprintf(mem, sizeof mem, "%s.bin", chip);
    snprintf(inf, sizeof inf, "%s.info", chip);
    cmd = load_state("command.tmp", &k);
    info = load_info(inf, unlocked);
    /* The chip's product code (byte 3) tells its locks: F2SCN (0x87) and F2SEN (0x9A) have
     * program flash only and one lock, which reads 0x03 unlocked and 0x00 locked. */
    if (info[3] == 0x87 || info[3] == 0x9A)
        unlocked = 0x03;

    switch (op) {
    case 1:
        info[4] = unlocked;
        r = !in || save_state(mem, in, n) || save_state(inf, info, INFO);
        break;
    case 2:
        if (!in) {
            r = 1;
            break;
        }
        memset(in, 0xFF, n);
        info[4] = unlocked;
        r = save_state(mem, in, n) || save_state(inf, info, INFO) || (d && save(d, in, n));
        break;
    case 3:
        r = usb3 ? save(d, info + 2, 64) : save(d, info, INFO);
        break;
    case 4:
        if (k < 3) {
            r = 1;
            break;
        }
        info[4] = (cmd[2] << 4 | cmd[2] >> 4) & unlocked;
        r = save_state(inf, info, INFO);
        break;
    case 5:
        c = load_state(mem, &cn);
        r = !in || save_padded(d, c, cn, n);
        free(c);
        break;
    case 6:
        if (usb3) {
            if (k < 4) {
                r = 1;
                break;
            }
            info[8] = cmd[3];
            for (i = 0; i < n && 9 + i < INFO; i++)
                info[9 + i] = in[i];
        } else {
            for (i = 3; i < k && 5 + i < INFO; i++)
                info[5 + i] = cmd[i];
        }
        r = save_state(inf, info, INFO);
        break;
    default:
        r = 1;
    }
    free(s);
    free(d);
    free(in);
    free(cmd);
    free(info);
    return r;
}

static uint32_t usb2(int item, const char *src, const char *des, int unlocked)
{
    return edp("board_edp_chip", item, src, des, unlocked, 0);
}

static uint32_t trim(const char *des)
{
    char *d = to_path(des);
    long n;
    unsigned char *out = load(d, &n), *info = load_info("board_edp3_chip.info", 0x33);
    uint32_t r;

    if (n < 3)
        out = realloc(out, n = 3);
    out[0] = 0xAA;
    out[1] = info[14];
    out[2] = info[15];
    r = save(d, out, n);
    free(d);
    free(out);
    free(info);
    return r;
}

/*
 * EDP3 board. 21..26 as 1..6 above on its target chip; 33 writes and 34 reads the slave
 * chip; 28, 29, 31, 32, 35 (power, channel, voltage, busy, I2C write) keep what they
 * send; 27, 36 (controller status, I2C read) leave des as the caller sized it: there is
 * nothing behind them to read. 30 (on-site trimming) answers as a board whose trim
 * succeeded: des[0] = 0xAA, des[1..2] = the trim the target chip holds (info bytes 14 and
 * 15, where the program's customer info puts trimmed value and temperature coefficient;
 * FF FF on a blank chip), the rest as sized.
 */
EXPORT uint32_t hardware_settings_usb3_01(int16_t item, const char *board, int16_t timeout,
                                           int16_t flash_chip, const char *src, const char *des)
{
    char name[32], *s;
    long n, sn;
    unsigned char *in, *slave;
    uint32_t r;

    if (item >= 21 && item <= 26)
        return edp("board_edp3_chip", item - 20, src, des, 0x33, 1);
    if (item == 27 || item == 36)
        return 0;
    if (item == 30)
        return trim(des);
    if (item != 28 && item != 29 && item != 31 && item != 32 && item != 33 && item != 34 && item != 35)
        return 1;
    s = to_path(src);
    in = load(s, &n);
    free(s);
    if (item == 34) {
        s = to_path(des);
        slave = load_state("board_edp3_slave.bin", &sn);
        r = !in || save_padded(s, slave, sn, n);
        free(s);
        free(slave);
    } else {
        if (item == 33)
            strcpy(name, "board_edp3_slave.bin");
        else
            sprintf(name, "board_edp3_item%d.bin", item);
        r = !in || save_state(name, in, n);
    }
    free(in);
    return r;
}

#define USB2(NAME, UNLOCKED)                                                                 \
    EXPORT uint32_t NAME(int16_t item, const char *board, int16_t timeout,              \
                         int16_t flash_chip, const char *src, const char *des)      \
    {                                                                                        \
        return usb2(item, src, des, UNLOCKED);                                               \
    }

USB2(hardware_settings_usb2_01, 0x33)
USB2(hardware_settings_usb2_02, 0x33)
USB2(hardware_settings_usb2_DC6688FLX, 0x33)
USB2(hardware_settings_usb2_DC6688FSX, 0x33)
USB2(hardware_settings_usb2_DC6688FLB, 0x33)
USB2(hardware_settings_usb2_DC6688FSB, 0x33)
USB2(hardware_settings_usb2_DC6088F5, 0x03)

EXPORT uint32_t hardware_settings_usb_02(int16_t item, const char *board, int16_t timeout,
                                          int16_t flash_chip, const char *src,
                                          const char *des, int16_t option)
{
    return slp(item, src, des);
}

EXPORT uint32_t hardware_settings_usb_01(int16_t item, const char *board, int16_t timeout,
                                          int16_t flash_chip, const char *src,
                                          const char *des, int16_t option)
{
    return slp(item, src, des);
}

#define SLP(NAME)                                                                            \
    EXPORT uint32_t NAME(int16_t item, const char *board, int16_t timeout,              \
                         int16_t flash_chip, const char *src, const char *des)      \
    {                                                                                        \
        return slp(item, src, des);                                                          \
    }

SLP(hardware_settings_usb_DC6688FLX)
SLP(hardware_settings_usb_DC6688FSX)
SLP(hardware_settings_usb_DC6688FLB)
SLP(hardware_settings_usb_DC6688FSB)
SLP(hardware_settings_usb_DC6688F2SCN)
SLP(hardware_settings_usb_DC6688F05S)
