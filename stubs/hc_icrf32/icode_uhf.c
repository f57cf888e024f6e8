/* Part of the stand-in for the reader's native library hc_icrf32.dll: the ISO 15693 (ICODE2) card and the UHF
 * (EPC Gen2) tag that lie on the reader, and the UHF reader's settings. What a call writes is kept for the life of
 * the process; the card file gives what no call can write: icode_uid (8 bytes), uhf_epc and uhf_tid (hex) and the
 * tag's signal strength uhf_rssi (decimal dBm). */
#include <stdio.h>
#include <stdlib.h>
#include "hc_icrf32.h"

/* ---- ISO 15693: 28 blocks of 4 bytes; the card is ready, quiet (answers only when addressed by UID) or selected
 * (answers requests with the select flag). ---- */
#define IC_BLOCKS 28
enum { IC_READY, IC_QUIET, IC_SELECTED };

static unsigned char ic_mem[IC_BLOCKS][4], ic_locked[IC_BLOCKS];
static unsigned char ic_afi, ic_dsfid, ic_afi_locked, ic_dsfid_locked, ic_eas, ic_eas_locked;
static unsigned char ic_cardtype, ic_mode;
static int ic_state;

/* 0 when the card answers a request with these flags (addressed requests name its uid). */
static short ic_card(intptr_t icdev, unsigned char Select_Flag, unsigned char Address_Flag,
                     const unsigned char *uid)
{
    unsigned char u[8];

    if (check_handle(icdev))
        return ERR_HANDLE;
    if (card_hex("icode_uid", u, 8) != 8)
        return ERR_NOCARD;
    if (Address_Flag ? memcmp(uid, u, 8) != 0 : Select_Flag ? ic_state != IC_SELECTED : ic_state == IC_QUIET)
        return ERR_NOCARD;
    return 0;
}

static short ic_blocks(unsigned char startblock, unsigned char blocknum)
{
    return blocknum == 0 || startblock + blocknum > IC_BLOCKS ? ERR_PARAM : 0;
}

/* Keeps the card type and mode the reader talks in; the stand-in's cards answer in any. */
short rf_config_mode(intptr_t icdev, unsigned char cardtype, unsigned char _Mode)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    ic_cardtype = cardtype, ic_mode = _Mode;
    return 0;
}

/* card_info gets the DSFID and the UID. With afi_flag, only a card of that AFI answers (AFI 0 asks all). */
short rf_inventory(intptr_t icdev, unsigned char afi_flag, unsigned char afi, unsigned char slot_Flag,
                   unsigned char *card_info)
{
    short st = ic_card(icdev, 0, 0, NULL);

    if (st)
        return st;
    if (afi_flag && afi && afi != ic_afi)
        return ERR_NOCARD;
    card_info[0] = ic_dsfid;
    card_hex("icode_uid", card_info + 1, 8);
    return 0;
}

short rf_select_uid(intptr_t icdev, const unsigned char *uid)
{
    short st = ic_card(icdev, 0, 1, uid);

    if (st == 0)
        ic_state = IC_SELECTED;
    return st;
}

short rf_reset_to_ready(intptr_t icdev, unsigned char Select_Flag, unsigned char Address_Flag,
                        const unsigned char *uid)
{
    short st = ic_card(icdev, Select_Flag, Address_Flag, uid);

    if (st == 0)
        ic_state = IC_READY;
    return st;
}

short rf_stay_quiet(intptr_t icdev, const unsigned char *uid)
{
    short st = ic_card(icdev, 0, 1, uid);

    if (st == 0)
        ic_state = IC_QUIET;
    return st;
}

/* The stand-in gives the blocks' data only, with or without Option_Flag. */
short rf_read_mulblock(intptr_t icdev, unsigned char Select_Flag, unsigned char Address_Flag,
                       unsigned char Option_Flag, const unsigned char *uid, unsigned char startblock,
                       unsigned char blocknum, unsigned char *_Data)
{
    short st = ic_card(icdev, Select_Flag, Address_Flag, uid);

    if (st == 0 && (st = ic_blocks(startblock, blocknum)) == 0)
        memcpy(_Data, ic_mem[startblock], blocknum * 4);
    return st;
}

/* Writes nothing when any of the blocks is locked. */
short rf_write_mulblock(intptr_t icdev, unsigned char Select_Flag, unsigned char Address_Flag,
                        const unsigned char *uid, unsigned char startblock, unsigned char blocknum,
                        const unsigned char *_Data)
{
    short st = ic_card(icdev, Select_Flag, Address_Flag, uid);
    int i;

    if (st || (st = ic_blocks(startblock, blocknum)))
        return st;
    for (i = startblock; i < startblock + blocknum; i++)
    {
        if (ic_locked[i])
            return ERR_LOCKED;
    }
    memcpy(ic_mem[startblock], _Data, blocknum * 4);
    return 0;
}

short rf_lock_block(intptr_t icdev, unsigned char Select_Flag, unsigned char Address_Flag,
                    const unsigned char *uid, unsigned char block)
{
    short st = ic_card(icdev, Select_Flag, Address_Flag, uid);

    if (st == 0 && (st = ic_blocks(block, 1)) == 0)
        ic_locked[block] = 1;
    return st;
}

/* Writes value into *field unless *locked. */
static short ic_set(intptr_t icdev, unsigned char Select_Flag, unsigned char Address_Flag,
                    const unsigned char *uid, unsigned char *field, const unsigned char *locked,
                    unsigned char value)
{
    short st = ic_card(icdev, Select_Flag, Address_Flag, uid);

    if (st)
        return st;
    if (*locked)
        return ERR_LOCKED;
    *field = value;
    return 0;
}

short rf_write_AFI(intptr_t icdev, unsigned char Select_Flag, unsigned char Address_Flag,
                   const unsigned char *uid, unsigned char afi)
{
    return ic_set(icdev, Select_Flag, Address_Flag, uid, &ic_afi, &ic_afi_locked, afi);
}

short rf_write_DSFID(intptr_t icdev, unsigned char Select_Flag, unsigned char Address_Flag,
                     const unsigned char *uid, unsigned char dsfid)
{
    return ic_set(icdev, Select_Flag, Address_Flag, uid, &ic_dsfid, &ic_dsfid_locked, dsfid);
}

short rf_lock_AFI(intptr_t icdev, unsigned char Select_Flag, unsigned char Address_Flag,
                  const unsigned char *uid)
{
    static const unsigned char unlocked = 0;

    return ic_set(icdev, Select_Flag, Address_Flag, uid, &ic_afi_locked, &unlocked, 1);
}

short rf_lock_DSFID(intptr_t icdev, unsigned char Select_Flag, unsigned char Address_Flag,
                    const unsigned char *uid)
{
    static const unsigned char unlocked = 0;

    return ic_set(icdev, Select_Flag, Address_Flag, uid, &ic_dsfid_locked, &unlocked, 1);
}

/* EAS requests go to the card as a non-addressed request; the stand-in does not use mode. */
short rf_set_EAS(intptr_t icdev, unsigned char mode)
{
    return ic_set(icdev, 0, 0, NULL, &ic_eas, &ic_eas_locked, 1);
}

short rf_lock_EAS(intptr_t icdev, unsigned char mode)
{
    static const unsigned char unlocked = 0;

    return ic_set(icdev, 0, 0, NULL, &ic_eas_locked, &unlocked, 1);
}

/* ---- UHF tag: banks 0 reserved (kill password, access password), 1 EPC (CRC, PC, EPC), 2 TID, 3 user; 32 words
 * each, words big-endian. Lock areas: 0 kill password, 1 access password, 2 EPC, 3 TID (locked from the factory),
 * 4 user. ---- */
#define UHF_WORDS 32

static unsigned char uhf_mem[4][UHF_WORDS * 2], uhf_locked[5], uhf_sel_epc[62];
static int uhf_ready, uhf_killed, uhf_sel_len, uhf_sel_mode = 1;
static unsigned char uhf_region = 1, uhf_channel, uhf_hfss, uhf_cw, uhf_modem[4];
static unsigned short uhf_power;

/* Length in bytes of the EPC that the PC word gives. */
static int uhf_epc_len(void)
{
    return (uhf_mem[1][2] >> 3) * 2;
}

/* CRC-16 of the PC and EPC, as the tag sends it in inventory: CCITT polynomial, preset FFFF, inverted. */
static unsigned short uhf_crc(void)
{
    unsigned short crc = 0xFFFF;
    int i, bit;

    for (i = 2; i < 4 + uhf_epc_len(); i++)
    {
        crc ^= (unsigned short)(uhf_mem[1][i] << 8);
        for (bit = 0; bit < 8; bit++)
            crc = (unsigned short)(crc & 0x8000 ? crc << 1 ^ 0x1021 : crc << 1);
    }
    return (unsigned short)~crc;
}

/* 0 when the tag answers. memop: a read, write, lock or kill, which select mode 2 also filters. Select mode 0 and
 * 2 filter by the EPC that uhf_TAG_Select_Set gave, mode 1 not. */
static short uhf_tag(intptr_t icdev, int memop)
{
    unsigned char epc[62];
    int n;

    if (check_handle(icdev))
        return ERR_HANDLE;
    if ((n = card_hex("uhf_epc", epc, sizeof epc)) < 0 || uhf_killed)
        return ERR_NOCARD;
    if (!uhf_ready)
    {
        uhf_mem[1][2] = (unsigned char)(n / 2 << 3);
        memcpy(uhf_mem[1] + 4, epc, n);
        card_hex("uhf_tid", uhf_mem[2], UHF_WORDS * 2);
        uhf_locked[3] = 1;
        uhf_ready = 1;
    }
    if (uhf_sel_len && (uhf_sel_mode == 0 || (uhf_sel_mode == 2 && memop)) &&
        (uhf_sel_len > uhf_epc_len() || memcmp(uhf_mem[1] + 4, uhf_sel_epc, uhf_sel_len) != 0))
        return ERR_NOCARD;
    return 0;
}

/* Checks the access password and the range of a memory operation, then gives the tag's PC and EPC. */
static short uhf_access(intptr_t icdev, const unsigned char *password, unsigned char memBank, short offset,
                        short len, unsigned char *pc, unsigned char *epc, unsigned char *epcLen)
{
    short st = uhf_tag(icdev, 1);

    if (st)
        return st;
    if (memcmp(password, uhf_mem[0] + 4, 4) != 0)
        return ERR_PASSWORD;
    if (memBank > 3 || offset < 0 || len <= 0 || offset + len > UHF_WORDS)
        return ERR_PARAM;
    memcpy(pc, uhf_mem[1] + 2, 2);
    *epcLen = (unsigned char)uhf_epc_len();
    memcpy(epc, uhf_mem[1] + 4, *epcLen);
    return 0;
}

short uhf_TAG_Inventory(intptr_t icdev, signed char *Rssi, unsigned char *pc, unsigned char *epc,
                        unsigned char *epcLen, unsigned char *crc)
{
    char rssi[16];
    unsigned short sum;
    short st = uhf_tag(icdev, 0);

    if (st)
        return st;
    sum = uhf_crc();
    uhf_mem[1][0] = (unsigned char)(sum >> 8), uhf_mem[1][1] = (unsigned char)sum;
    memcpy(crc, uhf_mem[1], 2);
    memcpy(pc, uhf_mem[1] + 2, 2);
    *epcLen = (unsigned char)uhf_epc_len();
    memcpy(epc, uhf_mem[1] + 4, *epcLen);
    *Rssi = (signed char)(card_value("uhf_rssi", rssi, sizeof rssi) < 0 ? 0 : atoi(rssi));
    return 0;
}

short uhf_TAG_Select_Set(intptr_t icdev, const unsigned char *EPC, unsigned char epcLen)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    if (epcLen > sizeof uhf_sel_epc)
        return ERR_PARAM;
    memcpy(uhf_sel_epc, EPC, epcLen);
    uhf_sel_len = epcLen;
    return 0;
}

short uhf_TAG_Select_Mode(intptr_t icdev, unsigned char Mode)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    if (Mode > 2)
        return ERR_PARAM;
    uhf_sel_mode = Mode;
    return 0;
}

/* offset and len count words. */
short uhf_TAG_Read(intptr_t icdev, const unsigned char *password, unsigned char memBank, short offset, short len,
                   unsigned char *data_buffer, unsigned char *pc, unsigned char *epc, unsigned char *epcLen)
{
    short st = uhf_access(icdev, password, memBank, offset, len, pc, epc, epcLen);

    if (st == 0)
        memcpy(data_buffer, uhf_mem[memBank] + 2 * offset, 2 * len);
    return st;
}

/* Writes nothing when a word falls in a locked area; pc and epc get the tag's before the write. */
short uhf_TAG_Write(intptr_t icdev, const unsigned char *password, unsigned char memBank, short offset, short len,
                    const unsigned char *data_buffer, unsigned char *pc, unsigned char *epc, unsigned char *epcLen)
{
    short st = uhf_access(icdev, password, memBank, offset, len, pc, epc, epcLen);
    int word;

    if (st)
        return st;
    for (word = offset; word < offset + len; word++)
    {
        if (uhf_locked[memBank == 0 ? word >= 2 : memBank + 1])
            return ERR_LOCKED;
    }
    memcpy(uhf_mem[memBank] + 2 * offset, data_buffer, 2 * len);
    return 0;
}

/* data_buffer: the 20-bit lock payload in 3 bytes, 10 mask bits then 10 action bits, two per area from the kill
 * password on; the first bit of a pair locks the area against writes, the second (permanent) the stand-in keeps
 * with it. */
short uhf_TAG_Lock_Set(intptr_t icdev, const unsigned char *password, const unsigned char *data_buffer)
{
    unsigned int payload = (unsigned int)(data_buffer[0] << 16 | data_buffer[1] << 8 | data_buffer[2]);
    short st = uhf_tag(icdev, 1);
    int area;

    if (st)
        return st;
    if (memcmp(password, uhf_mem[0] + 4, 4) != 0)
        return ERR_PASSWORD;
    for (area = 0; area < 5; area++)
    {
        if (payload >> (19 - 2 * area) & 1)
            uhf_locked[area] = payload >> (9 - 2 * area) & 1;
    }
    return 0;
}

/* A killed tag answers no more. */
short uhf_TAG_Kill(intptr_t icdev, const unsigned char *killpassword)
{
    short st = uhf_tag(icdev, 1);

    if (st)
        return st;
    if (memcmp(killpassword, uhf_mem[0], 4) != 0)
        return ERR_PASSWORD;
    uhf_killed = 1;
    return 0;
}

/* Regions: 1 China 920-925 MHz, 2 USA, 3 Europe, 4 China 840-845 MHz, 6 Korea; each has its count of channels. */
static const unsigned char uhf_channels[] = { 0, 20, 52, 15, 20, 0, 32 };

short uhf_TAG_Region_Set(intptr_t icdev, unsigned char regionCode)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    if (regionCode >= sizeof uhf_channels || uhf_channels[regionCode] == 0)
        return ERR_PARAM;
    uhf_region = regionCode, uhf_channel = 0;
    return 0;
}

short uhf_TAG_Channel_Set(intptr_t icdev, unsigned char CH_Index)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    if (CH_Index >= uhf_channels[uhf_region])
        return ERR_PARAM;
    uhf_channel = CH_Index;
    return 0;
}

short uhf_TAG_Channel_Get(intptr_t icdev, unsigned char *CH_Index)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    *CH_Index = uhf_channel;
    return 0;
}

short uhf_TAG_HFSS_Set(intptr_t icdev, unsigned char hfss)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    uhf_hfss = hfss;
    return 0;
}

short uhf_TAG_PaPower_Get(intptr_t icdev, unsigned short *papower)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    *papower = uhf_power;
    return 0;
}

short uhf_TAG_PaPower_Set(intptr_t icdev, unsigned short papower)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    uhf_power = papower;
    return 0;
}

short uhf_TAG_CW_Set(intptr_t icdev, unsigned char cw)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    uhf_cw = cw;
    return 0;
}

/* modemParam: 4 bytes (Q, Tari, frequency, harmonics). */
short uhf_TAG_Modem_Get(intptr_t icdev, unsigned char *modemParam)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    memcpy(modemParam, uhf_modem, sizeof uhf_modem);
    return 0;
}

short uhf_TAG_Modem_Set(intptr_t icdev, const unsigned char *modemParam)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    memcpy(uhf_modem, modemParam, sizeof uhf_modem);
    return 0;
}
