/* Part of the stand-in for the reader's native library hc_icrf32.dll: the ISO 14443 cards that lie on the reader,
 * one of each kind. A Mifare S70 (4K) card, a Type B CPU card, a Type A CPU card, an Ultralight C/EV1 card and an
 * NTAG215 card holding an NDEF area. What a call writes is kept for the life of the process; the card file gives
 * what no call can write: mifare_uid, typeb_atqb, cpu_ats, ul_uid, ntag_uid, ntag_version, ntag_sig (hex). */
#include <stdio.h>
#include <stdlib.h>
#include "hc_icrf32.h"

/* ---- Mifare S70: 32 sectors of 4 blocks, then 8 sectors of 16; keys and access bits in each sector trailer ---- */
#define MF_BLOCKS 256
#define MF_SECTORS 40

static unsigned char mf_mem[MF_BLOCKS][16];
static int mf_ready, mf_halted, mf_selected, mf_auth_sector = -1;

static int mf_sector(int block)
{
    return block < 128 ? block / 4 : 32 + (block - 128) / 16;
}

static int mf_trailer(int sector)
{
    return sector < 32 ? sector * 4 + 3 : 128 + (sector - 32) * 16 + 15;
}

/* 0 when the Mifare card lies on the reader; copies its UID (4 bytes) into uid when uid is not NULL. */
static short mf_card(intptr_t icdev, unsigned char *uid)
{
    unsigned char u[4];
    int s;

    if (check_handle(icdev))
        return ERR_HANDLE;
    if (card_hex("mifare_uid", u, 4) != 4)
        return ERR_NOCARD;
    if (!mf_ready)
    {
        for (s = 0; s < MF_SECTORS; s++)
        {
            unsigned char *t = mf_mem[mf_trailer(s)];
            memset(t, 0xFF, 16);
            t[7] = 0x07, t[8] = 0x80, t[9] = 0x69;
        }
        mf_mem[0][5] = 0x18, mf_mem[0][6] = 0x02;
        mf_ready = 1;
    }
    memcpy(mf_mem[0], u, 4);
    mf_mem[0][4] = u[0] ^ u[1] ^ u[2] ^ u[3];
    if (uid)
        memcpy(uid, u, 4);
    return 0;
}

/* 0 when block adr may be read or written: its sector is the one last authenticated. */
static short mf_access(intptr_t icdev, unsigned char adr)
{
    short st = mf_card(icdev, NULL);

    if (st)
        return st;
    return mf_auth_sector == mf_sector(adr) ? 0 : ERR_NOAUTH;
}

static short mf_put(intptr_t icdev, unsigned char adr, const unsigned char *data)
{
    short st = mf_access(icdev, adr);

    if (st)
        return st;
    if (adr == 0)
        return ERR_LOCKED;
    memcpy(mf_mem[adr], data, 16);
    return 0;
}

/* _Mode 0: idle cards only (a halted card stays silent); 1: all cards. TagType 0x0002 is an S70. */
short rf_request(intptr_t icdev, unsigned char _Mode, short *TagType)
{
    short st = mf_card(icdev, NULL);

    if (st)
        return st;
    if (mf_halted && _Mode == 0)
        return ERR_NOCARD;
    mf_halted = 0;
    *TagType = 0x0002;
    return 0;
}

short rf_anticoll(intptr_t icdev, unsigned char _Bcnt, unsigned int *_Snr)
{
    unsigned char u[4];
    short st = mf_card(icdev, u);

    if (st)
        return st;
    if (mf_halted)
        return ERR_NOCARD;
    memcpy(_Snr, u, 4);
    return 0;
}

/* _Size gets the card's SAK (0x18 for an S70). */
short rf_select(intptr_t icdev, unsigned int _Snr, unsigned char *_Size)
{
    unsigned char u[4];
    short st = mf_card(icdev, u);

    if (st)
        return st;
    if (mf_halted || memcmp(&_Snr, u, 4) != 0)
        return ERR_NOCARD;
    mf_selected = 1;
    *_Size = 0x18;
    return 0;
}

short rf_card(intptr_t icdev, unsigned char _Mode, unsigned char *_Snr)
{
    short tagtype;
    unsigned int snr;
    unsigned char size;
    short st = rf_request(icdev, _Mode, &tagtype);

    if (st == 0)
        st = rf_anticoll(icdev, 0, &snr);
    if (st == 0)
        st = rf_select(icdev, snr, &size);
    if (st == 0)
        memcpy(_Snr, &snr, 4);
    return st;
}

short rf_halt(intptr_t icdev)
{
    short st = mf_card(icdev, NULL);

    if (st)
        return st;
    mf_halted = 1, mf_selected = 0, mf_auth_sector = -1;
    return 0;
}

/* _Mode 0 uses key A, 4 (bit 2 set) key B, of the sector that holds block _BlockNr. */
short rf_authentication_key(intptr_t icdev, unsigned char _Mode, unsigned char _BlockNr, const unsigned char *_Key)
{
    short st = mf_card(icdev, NULL);
    const unsigned char *trailer = mf_mem[mf_trailer(mf_sector(_BlockNr))];

    if (st)
        return st;
    if (!mf_selected)
        return ERR_NOCARD;
    mf_auth_sector = -1;
    if (memcmp((_Mode & 4) ? trailer + 10 : trailer, _Key, 6) != 0)
        return ERR_AUTH;
    mf_auth_sector = mf_sector(_BlockNr);
    return 0;
}

/* A sector trailer reads its key A as zeros, as on the card. */
short rf_read(intptr_t icdev, unsigned char _Adr, unsigned char *_Data)
{
    short st = mf_access(icdev, _Adr);

    if (st)
        return st;
    memcpy(_Data, mf_mem[_Adr], 16);
    if (_Adr == mf_trailer(mf_sector(_Adr)))
        memset(_Data, 0, 6);
    return 0;
}

short rf_write(intptr_t icdev, unsigned char _Adr, const unsigned char *_Data)
{
    return mf_put(icdev, _Adr, _Data);
}

/* Fills _Data with the block as 32 upper-case hex characters and a NUL. */
short rf_read_hex(intptr_t icdev, unsigned char _Adr, unsigned char *_Data)
{
    unsigned char block[16];
    short st = rf_read(icdev, _Adr, block);
    int i;

    if (st)
        return st;
    for (i = 0; i < 16; i++)
        sprintf((char *)_Data + 2 * i, "%02X", block[i]);
    return 0;
}

short rf_write_hex(intptr_t icdev, unsigned char _Adr, const char *_Data)
{
    unsigned char block[16];
    unsigned int byte;
    int i;

    if (strlen(_Data) != 32)
        return ERR_PARAM;
    for (i = 0; i < 16; i++)
    {
        if (sscanf(_Data + 2 * i, "%2x", &byte) != 1)
            return ERR_PARAM;
        block[i] = (unsigned char)byte;
    }
    return mf_put(icdev, _Adr, block);
}

/* A value block: the value, its inverse and the value again (4 bytes each, low byte first), then the address, its
 * inverse, the address and its inverse. */
short rf_initval(intptr_t icdev, unsigned char _Adr, unsigned int _Value)
{
    unsigned char block[16];
    unsigned int inverse = ~_Value;

    memcpy(block, &_Value, 4);
    memcpy(block + 4, &inverse, 4);
    memcpy(block + 8, &_Value, 4);
    block[12] = block[14] = _Adr;
    block[13] = block[15] = (unsigned char)~_Adr;
    return mf_put(icdev, _Adr, block);
}

short rf_readval(intptr_t icdev, unsigned char _Adr, unsigned int *_Value)
{
    unsigned int value, inverse, copy;
    short st = mf_access(icdev, _Adr);

    if (st)
        return st;
    memcpy(&value, mf_mem[_Adr], 4);
    memcpy(&inverse, mf_mem[_Adr] + 4, 4);
    memcpy(&copy, mf_mem[_Adr] + 8, 4);
    if (value != ~inverse || value != copy)
        return ERR_PARAM;
    *_Value = value;
    return 0;
}

short rf_increment(intptr_t icdev, unsigned char _Adr, unsigned int _Value)
{
    unsigned int value;
    short st = rf_readval(icdev, _Adr, &value);

    return st ? st : rf_initval(icdev, _Adr, value + _Value);
}

short rf_decrement(intptr_t icdev, unsigned char _Adr, unsigned int _Value)
{
    unsigned int value;
    short st = rf_readval(icdev, _Adr, &value);

    return st ? st : rf_initval(icdev, _Adr, value - _Value);
}

/* Writes sector _SecNr's trailer: key A, the access bits built from the access conditions _B0.._B3 (C1C2C3 of
 * blocks 0-2 and of the trailer), the user byte _Bk and key B. Needs the sector authenticated. */
short rf_changeb3(intptr_t icdev, unsigned char _SecNr, const unsigned char *_KeyA, unsigned char _B0,
                  unsigned char _B1, unsigned char _B2, unsigned char _B3, unsigned char _Bk,
                  const unsigned char *_KeyB)
{
    unsigned char cond[4] = { _B0, _B1, _B2, _B3 }, *t;
    int c1 = 0, c2 = 0, c3 = 0, i;
    short st = mf_card(icdev, NULL);

    if (st)
        return st;
    if (_SecNr >= MF_SECTORS)
        return ERR_PARAM;
    if (mf_auth_sector != _SecNr)
        return ERR_NOAUTH;
    for (i = 0; i < 4; i++)
    {
        c1 |= ((cond[i] >> 2) & 1) << i;
        c2 |= ((cond[i] >> 1) & 1) << i;
        c3 |= (cond[i] & 1) << i;
    }
    t = mf_mem[mf_trailer(_SecNr)];
    memcpy(t, _KeyA, 6);
    t[6] = (unsigned char)((~c2 & 0xF) << 4 | (~c1 & 0xF));
    t[7] = (unsigned char)(c1 << 4 | (~c3 & 0xF));
    t[8] = (unsigned char)(c3 << 4 | c2);
    t[9] = _Bk;
    memcpy(t + 10, _KeyB, 6);
    return 0;
}

/* ---- CPU cards: the Type A card answers rf_pro_reset with its ATS, the Type B card (ATQB: 50, PUPI, AFI and
 * application data, protocol info) is activated by rf_attrib. An active card answers GET CHALLENGE
 * (00 84 00 00 len) with len random bytes and 9000, any other APDU with 6D00. ---- */
static int b_halted, cpu_active;

static int cpu_apdu(const unsigned char *sbuff, unsigned int slen, unsigned char *rbuff)
{
    int n = 0;

    if (slen == 5 && sbuff[0] == 0x00 && sbuff[1] == 0x84 && sbuff[2] == 0x00 && sbuff[3] == 0x00)
    {
        for (; n < sbuff[4]; n++)
            rbuff[n] = (unsigned char)rand();
        rbuff[n++] = 0x90;
    }
    else
        rbuff[n++] = 0x6D;
    rbuff[n++] = 0x00;
    return n;
}

/* _Afi 0 asks every card, another value only a card of that AFI; _Param bit 3 (WUPB) also wakes a halted card. */
short rf_request_b(intptr_t icdev, unsigned char _Afi, unsigned char _Param, unsigned char *ATQB)
{
    unsigned char atqb[12];

    if (check_handle(icdev))
        return ERR_HANDLE;
    if (card_hex("typeb_atqb", atqb, 12) != 12 || (_Afi && _Afi != atqb[5]) || (b_halted && !(_Param & 0x08)))
        return ERR_NOCARD;
    b_halted = 0;
    memcpy(ATQB, atqb, 12);
    return 0;
}

/* 0 when the Type B card whose PUPI is PUPI lies on the reader awake. */
static short b_card(intptr_t icdev, const unsigned char *PUPI)
{
    unsigned char atqb[12];

    if (check_handle(icdev))
        return ERR_HANDLE;
    if (card_hex("typeb_atqb", atqb, 12) != 12 || b_halted || memcmp(atqb + 1, PUPI, 4) != 0)
        return ERR_NOCARD;
    return 0;
}

short rf_attrib(intptr_t icdev, const unsigned char *PUPI, unsigned char CID, unsigned char _BrTx,
                unsigned char _BrRx)
{
    short st = b_card(icdev, PUPI);

    if (st == 0)
        cpu_active = 1;
    return st;
}

short rf_haltb(intptr_t icdev, const unsigned char *PUPI)
{
    short st = b_card(icdev, PUPI);

    if (st == 0)
        b_halted = 1, cpu_active = 0;
    return st;
}

short rf_pro_reset(intptr_t icdev, unsigned char *rlen, unsigned char *rbuff)
{
    int n;

    if (check_handle(icdev))
        return ERR_HANDLE;
    if ((n = card_hex("cpu_ats", rbuff, 255)) < 0)
        return ERR_NOCARD;
    *rlen = (unsigned char)n;
    cpu_active = 1;
    return 0;
}

short rf_pro_trn(intptr_t icdev, unsigned int slen, const unsigned char *sbuff, unsigned int *rlen,
                 unsigned char *rbuff)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    if (!cpu_active)
        return ERR_NOCARD;
    *rlen = (unsigned int)cpu_apdu(sbuff, slen, rbuff);
    return 0;
}

/* Returns the reply's length, or a negative status. */
short rf_pro_send(intptr_t icdev, unsigned char slen, const unsigned char *sbuff, unsigned char *rbuff)
{
    unsigned int rlen;
    short st = rf_pro_trn(icdev, slen, sbuff, &rlen, rbuff);

    return st ? st : (short)rlen;
}

/* ---- Ultralight C / EV1 and NTAG215: 4-byte pages, pages 0-1 hold the 7-byte UID and cannot be written; a read
 * gives 4 pages, rolling over past the last. ---- */
#define UL_PAGES 48
#define NTAG_PAGES 135
#define NTAG_PWD_PAGE 133

static unsigned char ul_mem[UL_PAGES][4], ntag_mem[NTAG_PAGES][4];
static unsigned char ul_key[16] = "IEMKAERB!NACUOYF";   /* the 3DES key cards leave the factory with */
static unsigned char ul_pwd[4] = { 0xFF, 0xFF, 0xFF, 0xFF };
static int ul_auth, ntag_ready;
static unsigned int ntag_reads;

/* 0 when the tag whose UID is under key lies on the reader; puts the UID and its check bytes into pages 0-2. */
static short tag_card(intptr_t icdev, const char *key, unsigned char (*mem)[4])
{
    unsigned char u[7];

    if (check_handle(icdev))
        return ERR_HANDLE;
    if (card_hex(key, u, 7) != 7)
        return ERR_NOCARD;
    memcpy(mem[0], u, 3);
    mem[0][3] = 0x88 ^ u[0] ^ u[1] ^ u[2];
    memcpy(mem[1], u + 3, 4);
    mem[2][0] = u[3] ^ u[4] ^ u[5] ^ u[6];
    return 0;
}

static short tag_read(unsigned char (*mem)[4], int pages, unsigned char adr, unsigned char *data)
{
    int i;

    if (adr >= pages)
        return ERR_PARAM;
    for (i = 0; i < 4; i++)
        memcpy(data + 4 * i, mem[(adr + i) % pages], 4);
    return 0;
}

static short tag_write(unsigned char (*mem)[4], int pages, unsigned char adr, const unsigned char *data)
{
    if (adr >= pages)
        return ERR_PARAM;
    if (adr < 2)
        return ERR_LOCKED;
    memcpy(mem[adr], data, 4);
    return 0;
}

short rf_authentication_ulc_key(intptr_t icdev, const unsigned char *_Key)
{
    short st = tag_card(icdev, "ul_uid", ul_mem);

    if (st)
        return st;
    ul_auth = memcmp(ul_key, _Key, 16) == 0;
    return ul_auth ? 0 : ERR_AUTH;
}

short rf_authentication_ulev_key(intptr_t icdev, const unsigned char *_Key)
{
    short st = tag_card(icdev, "ul_uid", ul_mem);

    if (st)
        return st;
    return memcmp(ul_pwd, _Key, 4) == 0 ? 0 : ERR_PASSWORD;
}

short rf_read_ulc(intptr_t icdev, unsigned char _Adr, unsigned char *_Data)
{
    short st = tag_card(icdev, "ul_uid", ul_mem);

    return st ? st : tag_read(ul_mem, UL_PAGES, _Adr, _Data);
}

short rf_write_ulc(intptr_t icdev, unsigned char _Adr, const unsigned char *_Data)
{
    short st = tag_card(icdev, "ul_uid", ul_mem);

    return st ? st : tag_write(ul_mem, UL_PAGES, _Adr, _Data);
}

/* Needs the card authenticated with its current key. */
short rf_changekey_ulc(intptr_t icdev, const unsigned char *_Key)
{
    short st = tag_card(icdev, "ul_uid", ul_mem);

    if (st)
        return st;
    if (!ul_auth)
        return ERR_NOAUTH;
    memcpy(ul_key, _Key, 16);
    return 0;
}

/* The NTAG's password lies in its PWD page (FF FF FF FF from the factory); writing that page sets it. */
static short ntag_card(intptr_t icdev)
{
    short st = tag_card(icdev, "ntag_uid", ntag_mem);

    if (st == 0 && !ntag_ready)
    {
        memset(ntag_mem[NTAG_PWD_PAGE], 0xFF, 4);
        ntag_ready = 1;
    }
    return st;
}

short rf_NTAG_Authention(intptr_t icdev, const unsigned char *key)
{
    short st = ntag_card(icdev);

    if (st)
        return st;
    return memcmp(ntag_mem[NTAG_PWD_PAGE], key, 4) == 0 ? 0 : ERR_PASSWORD;
}

/* Each read counts in the NFC counter (counter 2). */
short rf_NTAG_read(intptr_t icdev, unsigned char _Adr, unsigned char *_Data)
{
    short st = ntag_card(icdev);

    if (st == 0 && (st = tag_read(ntag_mem, NTAG_PAGES, _Adr, _Data)) == 0)
        ntag_reads++;
    return st;
}

short rf_NTAG_write(intptr_t icdev, unsigned char _Adr, const unsigned char *_Data)
{
    short st = ntag_card(icdev);

    return st ? st : tag_write(ntag_mem, NTAG_PAGES, _Adr, _Data);
}

/* data gets the 3-byte counter, low byte first. */
short rf_NTAG_readCounter(intptr_t icdev, unsigned char number, unsigned char *data)
{
    short st = ntag_card(icdev);

    if (st)
        return st;
    if (number != 2)
        return ERR_PARAM;
    data[0] = (unsigned char)ntag_reads;
    data[1] = (unsigned char)(ntag_reads >> 8);
    data[2] = (unsigned char)(ntag_reads >> 16);
    return 0;
}

short rf_NTAG_getVersion(intptr_t icdev, int32_t *len, unsigned char *data)
{
    short st = ntag_card(icdev);

    if (st)
        return st;
    memset(data, 0, 8);
    card_hex("ntag_version", data, 8);
    *len = 8;
    return 0;
}

short rf_NTAG_readSIG(intptr_t icdev, unsigned char *data)
{
    short st = ntag_card(icdev);

    if (st)
        return st;
    memset(data, 0, 32);
    card_hex("ntag_sig", data, 32);
    return 0;
}

/* ---- NDEF area of the NTAG: state 0 not NDEF formatted, 1 formatted and empty, 2 holding a message ---- */
#define NDEF_SIZE 496
#define NDEF_CONFIGS 16

static unsigned char ndef_data[NDEF_SIZE];
static unsigned short ndef_len, ndef_config[NDEF_CONFIGS];
static unsigned char ndef_state;

static short ndef_card(intptr_t icdev)
{
    short st = ntag_card(icdev);

    return st ? st : ndef_state ? 0 : ERR_NONDEF;
}

short rf_Tag_FormatNdef(intptr_t icdev)
{
    short st = ntag_card(icdev);

    if (st == 0)
        ndef_state = 1, ndef_len = 0;
    return st;
}

short rf_Tag_WriteNdef(intptr_t icdev, const unsigned char *pData, unsigned short pLength)
{
    short st = ndef_card(icdev);

    if (st)
        return st;
    if (pLength == 0 || pLength > NDEF_SIZE)
        return ERR_PARAM;
    memcpy(ndef_data, pData, pLength);
    ndef_len = pLength, ndef_state = 2;
    return 0;
}

short rf_Tag_ReadNdef(intptr_t icdev, unsigned char *pData, unsigned short *pLength)
{
    short st = ndef_card(icdev);

    if (st)
        return st;
    memcpy(pData, ndef_data, ndef_len);
    *pLength = ndef_len;
    return 0;
}

short rf_Tag_CheckNdef(intptr_t icdev, unsigned char *pTagState)
{
    short st = ntag_card(icdev);

    if (st == 0)
        *pTagState = ndef_state;
    return st;
}

short rf_Tag_EraseNdef(intptr_t icdev)
{
    short st = ndef_card(icdev);

    if (st == 0)
        ndef_state = 1, ndef_len = 0;
    return st;
}

/* Back to the factory state: not NDEF formatted. */
short rf_Tag_ResetNdef(intptr_t icdev)
{
    short st = ntag_card(icdev);

    if (st == 0)
        ndef_state = 0, ndef_len = 0;
    return st;
}

short rf_Tag_SetConfigNdef(intptr_t icdev, unsigned short wConfig, unsigned short wValue)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    if (wConfig >= NDEF_CONFIGS)
        return ERR_PARAM;
    ndef_config[wConfig] = wValue;
    return 0;
}

short rf_Tag_GetConfigNdef(intptr_t icdev, unsigned short wConfig, unsigned short *pValue)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    if (wConfig >= NDEF_CONFIGS)
        return ERR_PARAM;
    *pValue = ndef_config[wConfig];
    return 0;
}
