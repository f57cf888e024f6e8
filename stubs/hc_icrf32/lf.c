/* Part of the stand-in for the reader's native library hc_icrf32.dll: the 125 kHz antenna and the LF cards that lie
 * on it, an EM4100 ID card, a T5557 card and an EM4305 card. They answer only while the antenna is on (Open_Mod).
 * What a call writes is kept for the life of the process; the card file gives em_id (the ID card's 5 bytes),
 * t5557_pwd (the T5557's page password, 4 bytes, as the card comes) and em4305_uid (the EM4305's UID word). */
#include <stdio.h>
#include <stdlib.h>
#include "hc_icrf32.h"

static int lf_on;
static short lf_rate;

short LF_Set_Datarate(intptr_t icdev, short Datarate)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    lf_rate = Datarate;
    return 0;
}

short Open_Mod(intptr_t icdev)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    lf_on = 1;
    return 0;
}

/* ---- T5557: pages 0 and 1 of 8 blocks (4 bytes); block 7 of page 0 holds the password, which the card asks for
 * while the PWD bit of its configuration (block 0) is set. Written as an EM4100 card it answers with that ID. ---- */
#define T5_PWD_BIT(config) ((config)[3] & 0x10)

static unsigned char t5_mem[2][8][4], t5_locked[2][8], t5_em_id[5];
static int t5_ready, t5_em;

static short t5_card(intptr_t icdev)
{
    unsigned char pwd[4];

    if (check_handle(icdev))
        return ERR_HANDLE;
    if (!lf_on || card_hex("t5557_pwd", pwd, 4) != 4)
        return ERR_NOCARD;
    if (!t5_ready)
    {
        memcpy(t5_mem[0][7], pwd, 4);
        t5_ready = 1;
    }
    return 0;
}

static short t5_block(intptr_t icdev, short Page_Num, short Block_Num)
{
    short st = t5_card(icdev);

    if (st)
        return st;
    return Page_Num < 0 || Page_Num > 1 || Block_Num < 0 || Block_Num > 7 ? ERR_PARAM : 0;
}

/* LockBit 1 locks the block after writing it. */
static short t5_write(short Page_Num, short Block_Num, short LockBit, const unsigned char *data_buffer)
{
    if (t5_locked[Page_Num][Block_Num])
        return ERR_LOCKED;
    memcpy(t5_mem[Page_Num][Block_Num], data_buffer, 4);
    t5_locked[Page_Num][Block_Num] = LockBit != 0;
    return 0;
}

short E5557_Write_Free(intptr_t icdev, short Page_Num, short Block_Num, short LockBit,
                       const unsigned char *data_buffer)
{
    short st = t5_block(icdev, Page_Num, Block_Num);

    if (st)
        return st;
    if (T5_PWD_BIT(t5_mem[0][0]))
        return ERR_NOAUTH;
    return t5_write(Page_Num, Block_Num, LockBit, data_buffer);
}

short E5557_Write_Pwd(intptr_t icdev, short Page_Num, short Block_Num, short LockBit, const unsigned char *Password,
                      const unsigned char *data_buffer)
{
    short st = t5_block(icdev, Page_Num, Block_Num);

    if (st)
        return st;
    if (memcmp(Password, t5_mem[0][7], 4) != 0)
        return ERR_PASSWORD;
    return t5_write(Page_Num, Block_Num, LockBit, data_buffer);
}

/* The password counts only while the PWD bit is set; the stand-in does not use AorBit. */
short E5557_Direct_Read(intptr_t icdev, short Page_Num, short Block_Num, short AorBit, const unsigned char *Password,
                        unsigned char *data_buffer)
{
    short st = t5_block(icdev, Page_Num, Block_Num);

    if (st)
        return st;
    if (T5_PWD_BIT(t5_mem[0][0]) && memcmp(Password, t5_mem[0][7], 4) != 0)
        return ERR_PASSWORD;
    memcpy(data_buffer, t5_mem[Page_Num][Block_Num], 4);
    return 0;
}

/* Wakes the card with its password (answer on request). */
short E5557_Aor(intptr_t icdev, const unsigned char *Password)
{
    short st = t5_card(icdev);

    if (st)
        return st;
    return memcmp(Password, t5_mem[0][7], 4) == 0 ? 0 : ERR_PASSWORD;
}

/* Writes the T5557 as an EM4100 card of this ID. */
short Build_EM_Card(intptr_t icdev, const unsigned char *cardId)
{
    short st = t5_card(icdev);

    if (st == 0)
        memcpy(t5_em_id, cardId, 5), t5_em = 1;
    return st;
}

/* Restores the T5557 written as an EM4100 card. */
short Reset_EM_Card(intptr_t icdev)
{
    short st = t5_card(icdev);

    if (st == 0)
        t5_em = 0;
    return st;
}

/* ---- EM4305: 16 words of 4 bytes; word 1 the UID, word 2 the password that login checks. Protect and disable need
 * the login; a protected word takes no writes; a disabled card answers no more until the antenna goes off. Written
 * as an ID card it answers as an EM4100 card of that ID. ---- */
#define E4_WORDS 16

static unsigned char e4_mem[E4_WORDS][4], e4_protected[E4_WORDS], e4_em_id[5];
static int e4_login, e4_disabled, e4_em;

static short e4_card(intptr_t icdev)
{
    unsigned char uid[4];

    if (check_handle(icdev))
        return ERR_HANDLE;
    if (!lf_on || e4_disabled || card_hex("em4305_uid", uid, 4) != 4)
        return ERR_NOCARD;
    memcpy(e4_mem[1], uid, 4);
    return 0;
}

short Close_Mod(intptr_t icdev)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    lf_on = 0, e4_login = 0, e4_disabled = 0;
    return 0;
}

/* cardId gets the 5-byte ID of the card that answers as an EM4100: a T5557 or EM4305 written as one, else the ID
 * card. */
short Read_EM_Card(intptr_t icdev, unsigned char *cardId)
{
    if (t5_card(icdev) == 0 && t5_em)
        memcpy(cardId, t5_em_id, 5);
    else if (e4_card(icdev) == 0 && e4_em)
        memcpy(cardId, e4_em_id, 5);
    else if (check_handle(icdev))
        return ERR_HANDLE;
    else if (!lf_on || card_hex("em_id", cardId, 5) != 5)
        return ERR_NOCARD;
    return 0;
}

short EM4305_Write(intptr_t icdev, unsigned char addr, const unsigned char *data_buffer)
{
    short st = e4_card(icdev);

    if (st)
        return st;
    if (addr >= E4_WORDS)
        return ERR_PARAM;
    if (addr == 1 || e4_protected[addr])
        return ERR_LOCKED;
    memcpy(e4_mem[addr], data_buffer, 4);
    return 0;
}

/* Both reads give the word; they differ only in how the card codes it on air. */
static short e4_read(intptr_t icdev, unsigned char addr, unsigned char *data_buffer)
{
    short st = e4_card(icdev);

    if (st)
        return st;
    if (addr >= E4_WORDS)
        return ERR_PARAM;
    memcpy(data_buffer, e4_mem[addr], 4);
    return 0;
}

short EM4305_Read_Biphase(intptr_t icdev, unsigned char addr, unsigned char *data_buffer)
{
    return e4_read(icdev, addr, data_buffer);
}

short EM4305_Read_Manchester(intptr_t icdev, unsigned char addr, unsigned char *data_buffer)
{
    return e4_read(icdev, addr, data_buffer);
}

short EM4305_Login(intptr_t icdev, const unsigned char *pwd)
{
    short st = e4_card(icdev);

    if (st)
        return st;
    e4_login = memcmp(pwd, e4_mem[2], 4) == 0;
    return e4_login ? 0 : ERR_PASSWORD;
}

/* Protects addNumber words from addr on. */
short EM4305_Protect(intptr_t icdev, unsigned char addr, unsigned char addNumber)
{
    short st = e4_card(icdev);

    if (st)
        return st;
    if (!e4_login)
        return ERR_NOAUTH;
    if (addr + addNumber > E4_WORDS)
        return ERR_PARAM;
    memset(e4_protected + addr, 1, addNumber);
    return 0;
}

short EM4305_Disable(intptr_t icdev)
{
    short st = e4_card(icdev);

    if (st)
        return st;
    if (!e4_login)
        return ERR_NOAUTH;
    e4_disabled = 1;
    return 0;
}

/* The mode goes into the first byte of the configuration word (word 4). */
short EM4305_SetCardMode(intptr_t icdev, unsigned char mode)
{
    short st = e4_card(icdev);

    if (st == 0)
        e4_mem[4][0] = mode;
    return st;
}

/* With islock, lock_pw becomes the password and every word is protected. */
short EM4305_WriteIDCard(intptr_t icdev, const unsigned char *ID, unsigned char islock, const unsigned char *lock_pw)
{
    short st = e4_card(icdev);

    if (st)
        return st;
    memcpy(e4_em_id, ID, 5);
    e4_em = 1;
    if (islock)
    {
        memcpy(e4_mem[2], lock_pw, 4);
        memset(e4_protected, 1, E4_WORDS);
    }
    return 0;
}
