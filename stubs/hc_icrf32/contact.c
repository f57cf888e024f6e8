/* Part of the stand-in for the reader's native library hc_icrf32.dll: the contact slots. Contact CPU and SAM cards
 * (ATR from the card file, GET CHALLENGE), the AT24C memories, AT45D041, SLE4442 and SLE4428, and hex_asc. Each
 * memory card is present while its card-file key exists (at24c01a ... at24c1024, at45d041, sle4442, sle4428), whose
 * hex value is the memory's first bytes; the rest reads 0xFF until written. What calls write is kept for the life
 * of the process. */
#include <stdio.h>
#include <stdlib.h>
#include <time.h>
#include "hc_icrf32.h"

void code_init(struct code *k, int n, int len, short max)
{
    for (; n > 0; n--, k++)
    {
        memset(k->value, 0xFF, sizeof k->value);
        k->len = len;
        k->max = k->counter = max;
        k->presented = 0;
    }
}

short code_check(struct code *k, const unsigned char *data, int len)
{
    if (k->counter == 0)
        return ERR_COUNTER;
    if (len != k->len || memcmp(k->value, data, len) != 0)
    {
        k->counter--;
        k->presented = 0;
        return ERR_PASSWORD;
    }
    k->counter = k->max;
    k->presented = 1;
    return 0;
}

short code_change(struct code *k, const unsigned char *data, int len)
{
    if (!k->presented)
        return ERR_NOAUTH;
    if (len != k->len)
        return ERR_PARAM;
    memcpy(k->value, data, len);
    return 0;
}

short code_read(struct code *k, unsigned char *out, int len)
{
    if (!k->presented)
        return ERR_NOAUTH;
    if (len <= 0 || len > k->len)
        return ERR_PARAM;
    memcpy(out, k->value, len);
    return 0;
}

short chip_ready(intptr_t icdev, struct chip *c)
{
    char text[8];

    if (check_handle(icdev))
        return ERR_HANDLE;
    if (card_value(c->key, text, sizeof text) < 0)
        return ERR_NOCARD;
    if (!c->loaded)
    {
        memset(c->mem, 0xFF, c->size);
        card_hex(c->key, c->mem, c->size);
        if (c->init != NULL)
            c->init();
        c->loaded = 1;
    }
    return 0;
}

short chip_range(long offset, long len, long max)
{
    return (offset < 0 || len <= 0 || offset + len > max) ? ERR_PARAM : 0;
}

short chip_read(intptr_t icdev, struct chip *c, long offset, long len, unsigned char *buf)
{
    short st = chip_ready(icdev, c);

    if (st == 0)
        st = chip_range(offset, len, c->size);
    if (st == 0)
        memcpy(buf, c->mem + offset, len);
    return st;
}

short chip_write(intptr_t icdev, struct chip *c, long offset, long len, const unsigned char *data)
{
    long i;
    short st = chip_ready(icdev, c);

    if (st == 0)
        st = chip_range(offset, len, c->size);
    if (st == 0 && c->sc != NULL && !c->sc->presented)
        st = ERR_NOAUTH;
    for (i = offset; st == 0 && i < offset + len && i < c->nprot; i++)
    {
        if (c->prot[i])
            st = ERR_LOCKED;
    }
    if (st == 0)
        memcpy(c->mem + offset, data, len);
    return st;
}

/* Protects bytes offset..offset+len-1 of c when they hold data, after writing data there when write is set. */
static short chip_protect(intptr_t icdev, struct chip *c, long offset, long len, const unsigned char *data, int write)
{
    short st = write ? chip_write(icdev, c, offset, len, data) : chip_ready(icdev, c);

    if (st)
        return st;
    if (chip_range(offset, len, c->nprot))
        return ERR_PARAM;
    if (!c->sc->presented)
        return ERR_NOAUTH;
    if (memcmp(c->mem + offset, data, len) != 0)
        return ERR_PARAM;
    memset(c->prot + offset, 1, len);
    return 0;
}

/* Writes two upper-case ASCII hex characters for each of the length bytes of hex. */
short hex_asc(const unsigned char *hex, unsigned char *asc, int length)
{
    static const char digits[] = "0123456789ABCDEF";
    int i;

    for (i = 0; i < length; i++)
    {
        asc[2 * i] = digits[hex[i] >> 4];
        asc[2 * i + 1] = digits[hex[i] & 0x0F];
    }
    return 0;
}

/* Contact CPU card (CardType 0, card-file key cpu_atr) and SAM cards (CardType 1-4, keys sam1_atr ... sam4_atr). */
#define SLOTS 5

static unsigned char slot_baud[SLOTS];

/* Reads the ATR of the card in slot CardType into atr (33 bytes at most); returns its length, or -1 for no card. */
static int slot_atr(unsigned char CardType, unsigned char *atr)
{
    char key[16];

    if (CardType >= SLOTS)
        return -1;
    if (CardType == 0)
        strcpy(key, "cpu_atr");
    else
        snprintf(key, sizeof key, "sam%d_atr", CardType);
    return card_hex(key, atr, 33);
}

/* The card's answer to an APDU: GET CHALLENGE (00 84 00 00 len) gives len random bytes and 90 00, any other 6D 00. */
static unsigned int apdu(const unsigned char *s, unsigned int slen, unsigned char *r)
{
    static int seeded;
    unsigned int n = 0;

    if (slen == 5 && s[0] == 0x00 && s[1] == 0x84 && s[2] == 0x00 && s[3] == 0x00)
    {
        if (!seeded)
        {
            srand((unsigned int)time(NULL));
            seeded = 1;
        }
        for (; n < s[4]; n++)
            r[n] = (unsigned char)rand();
        r[n++] = 0x90;
    }
    else
        r[n++] = 0x6D;
    r[n++] = 0x00;
    return n;
}

short sam_slt_reset(intptr_t icdev, unsigned char CardType, unsigned int *rlen, unsigned char *rbuffer)
{
    int n;

    *rlen = 0;
    if (check_handle(icdev))
        return ERR_HANDLE;
    if ((n = slot_atr(CardType, rbuffer)) < 0)
        return ERR_NOCARD;
    *rlen = (unsigned int)n;
    return 0;
}

short sam_slt_protocol(intptr_t icdev, unsigned char CardType, unsigned int slen, const unsigned char *sbuffer,
                       unsigned int *rlen, unsigned char *rbuffer)
{
    unsigned char atr[33];

    *rlen = 0;
    if (check_handle(icdev))
        return ERR_HANDLE;
    if (slot_atr(CardType, atr) < 0)
        return ERR_NOCARD;
    *rlen = apdu(sbuffer, slen, rbuffer);
    return 0;
}

/* Returns the length of the answer in rbuffer, or a negative error code. */
short sam_slt_send(intptr_t icdev, unsigned char CardType, unsigned char slen, const unsigned char *sbuffer,
                   unsigned char *rbuffer)
{
    unsigned int rlen;
    short st = sam_slt_protocol(icdev, CardType, slen, sbuffer, &rlen, rbuffer);

    return st ? st : (short)rlen;
}

short set_card_baud(intptr_t icdev, unsigned char CardType, unsigned char BaudCode)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    if (CardType >= SLOTS)
        return ERR_PARAM;
    slot_baud[CardType] = BaudCode;
    return 0;
}

/* AT24C01A ... AT24C1024: 1 to 1024 Kbit. */
static unsigned char mem24c01a[128];
static struct chip at24c01a = { "at24c01a", sizeof mem24c01a, mem24c01a };
static unsigned char mem24c02[256];
static struct chip at24c02 = { "at24c02", sizeof mem24c02, mem24c02 };
static unsigned char mem24c04[512];
static struct chip at24c04 = { "at24c04", sizeof mem24c04, mem24c04 };
static unsigned char mem24c08[1024];
static struct chip at24c08 = { "at24c08", sizeof mem24c08, mem24c08 };
static unsigned char mem24c16[2048];
static struct chip at24c16 = { "at24c16", sizeof mem24c16, mem24c16 };
static unsigned char mem24c32[4096];
static struct chip at24c32 = { "at24c32", sizeof mem24c32, mem24c32 };
static unsigned char mem24c64[8192];
static struct chip at24c64 = { "at24c64", sizeof mem24c64, mem24c64 };
static unsigned char mem24c128[16384];
static struct chip at24c128 = { "at24c128", sizeof mem24c128, mem24c128 };
static unsigned char mem24c256[32768];
static struct chip at24c256 = { "at24c256", sizeof mem24c256, mem24c256 };
static unsigned char mem24c512[65536];
static struct chip at24c512 = { "at24c512", sizeof mem24c512, mem24c512 };
static unsigned char mem24c1024[131072];
static struct chip at24c1024 = { "at24c1024", sizeof mem24c1024, mem24c1024 };

short swr_24c01a(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return chip_write(icdev, &at24c01a, offset, len, data_buffer);
}

short srd_24c01a(intptr_t icdev, short offset, short len, unsigned char *data_buffer)
{
    return chip_read(icdev, &at24c01a, offset, len, data_buffer);
}

short swr_24c02(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return chip_write(icdev, &at24c02, offset, len, data_buffer);
}

short srd_24c02(intptr_t icdev, short offset, short len, unsigned char *data_buffer)
{
    return chip_read(icdev, &at24c02, offset, len, data_buffer);
}

short swr_24c04(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return chip_write(icdev, &at24c04, offset, len, data_buffer);
}

short srd_24c04(intptr_t icdev, short offset, short len, unsigned char *data_buffer)
{
    return chip_read(icdev, &at24c04, offset, len, data_buffer);
}

short swr_24c08(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return chip_write(icdev, &at24c08, offset, len, data_buffer);
}

short srd_24c08(intptr_t icdev, short offset, short len, unsigned char *data_buffer)
{
    return chip_read(icdev, &at24c08, offset, len, data_buffer);
}

short swr_24c16(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return chip_write(icdev, &at24c16, offset, len, data_buffer);
}

short srd_24c16(intptr_t icdev, short offset, short len, unsigned char *data_buffer)
{
    return chip_read(icdev, &at24c16, offset, len, data_buffer);
}

short swr_24c32(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return chip_write(icdev, &at24c32, offset, len, data_buffer);
}

short srd_24c32(intptr_t icdev, short offset, short len, unsigned char *data_buffer)
{
    return chip_read(icdev, &at24c32, offset, len, data_buffer);
}

short swr_24c64(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return chip_write(icdev, &at24c64, offset, len, data_buffer);
}

short srd_24c64(intptr_t icdev, short offset, short len, unsigned char *data_buffer)
{
    return chip_read(icdev, &at24c64, offset, len, data_buffer);
}

short swr_24c128(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return chip_write(icdev, &at24c128, offset, len, data_buffer);
}

short srd_24c128(intptr_t icdev, short offset, short len, unsigned char *data_buffer)
{
    return chip_read(icdev, &at24c128, offset, len, data_buffer);
}

short swr_24c256(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return chip_write(icdev, &at24c256, offset, len, data_buffer);
}

short srd_24c256(intptr_t icdev, short offset, short len, unsigned char *data_buffer)
{
    return chip_read(icdev, &at24c256, offset, len, data_buffer);
}

short swr_24c512(intptr_t icdev, int offset, int len, const unsigned char *data_buffer)
{
    return chip_write(icdev, &at24c512, offset, len, data_buffer);
}

short srd_24c512(intptr_t icdev, int offset, int len, unsigned char *data_buffer)
{
    return chip_read(icdev, &at24c512, offset, len, data_buffer);
}

short swr_24c1024(intptr_t icdev, int offset, int len, const unsigned char *data_buffer)
{
    return chip_write(icdev, &at24c1024, offset, len, data_buffer);
}

short srd_24c1024(intptr_t icdev, int offset, int len, unsigned char *data_buffer)
{
    return chip_read(icdev, &at24c1024, offset, len, data_buffer);
}

/* AT45D041: 2048 pages of 264 bytes. */
#define AT45_PAGES 2048
#define AT45_PAGE 264

static unsigned char mem45d041[AT45_PAGES * AT45_PAGE];
static struct chip at45d041 = { "at45d041", sizeof mem45d041, mem45d041 };

/* ERR_PARAM unless offset..offset+len-1 lies within one page. */
static short page_range(short page, short offset, unsigned short len)
{
    return (page < 0 || page >= AT45_PAGES) ? ERR_PARAM : chip_range(offset, len, AT45_PAGE);
}

short srd_45d041(intptr_t icdev, short page, short offset, unsigned short len, unsigned char *data_buffer)
{
    short st = chip_ready(icdev, &at45d041);

    if (st == 0)
        st = page_range(page, offset, len);
    return st ? st : chip_read(icdev, &at45d041, (long)page * AT45_PAGE + offset, len, data_buffer);
}

short swr_45d041(intptr_t icdev, short page, short offset, unsigned short len, const unsigned char *data_buffer)
{
    short st = chip_ready(icdev, &at45d041);

    if (st == 0)
        st = page_range(page, offset, len);
    return st ? st : chip_write(icdev, &at45d041, (long)page * AT45_PAGE + offset, len, data_buffer);
}

/* SLE4442: 256 bytes, the first 32 protectable; a 3-byte security code with 3 attempts, needed for writes. */
static unsigned char mem4442[256], prot4442[32];
static struct code sc4442;

static void init4442(void)
{
    code_init(&sc4442, 1, 3, 3);
}

static struct chip sle4442 = { "sle4442", sizeof mem4442, mem4442, &sc4442, prot4442, sizeof prot4442, init4442 };

short chk_4442(intptr_t icdev)
{
    return chip_ready(icdev, &sle4442);
}

short srd_4442(intptr_t icdev, short offset, short len, unsigned char *data_buffer)
{
    return chip_read(icdev, &sle4442, offset, len, data_buffer);
}

short swr_4442(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return chip_write(icdev, &sle4442, offset, len, data_buffer);
}

/* The 32 protection bits, byte 0 first and each byte's bit 0 first: 1 while that byte is writable, 0 once protected. */
short prd_4442(intptr_t icdev, short len, unsigned char *data_buffer)
{
    int i;
    short st = chip_ready(icdev, &sle4442);

    if (st)
        return st;
    if (len <= 0 || len > 4)
        return ERR_PARAM;
    memset(data_buffer, 0, len);
    for (i = 0; i < len * 8; i++)
    {
        if (!prot4442[i])
            data_buffer[i / 8] |= (unsigned char)(1 << (i % 8));
    }
    return 0;
}

short pwr_4442(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return chip_protect(icdev, &sle4442, offset, len, data_buffer, 0);
}

short csc_4442(intptr_t icdev, short len, const unsigned char *data_buffer)
{
    short st = chip_ready(icdev, &sle4442);

    return st ? st : code_check(&sc4442, data_buffer, len);
}

short wsc_4442(intptr_t icdev, short len, const unsigned char *data_buffer)
{
    short st = chip_ready(icdev, &sle4442);

    return st ? st : code_change(&sc4442, data_buffer, len);
}

short rsc_4442(intptr_t icdev, short len, unsigned char *data_buffer)
{
    short st = chip_ready(icdev, &sle4442);

    return st ? st : code_read(&sc4442, data_buffer, len);
}

short rsct_4442(intptr_t icdev, short *counter)
{
    short st = chip_ready(icdev, &sle4442);

    if (st == 0)
        *counter = sc4442.counter;
    return st;
}

/* SLE4428: 1024 bytes, each protectable; a 2-byte security code with 8 attempts, needed for writes. */
static unsigned char mem4428[1024], prot4428[1024];
static struct code sc4428;

static void init4428(void)
{
    code_init(&sc4428, 1, 2, 8);
}

static struct chip sle4428 = { "sle4428", sizeof mem4428, mem4428, &sc4428, prot4428, sizeof prot4428, init4428 };

short srd_4428(intptr_t icdev, short offset, short len, unsigned char *data_buffer)
{
    return chip_read(icdev, &sle4428, offset, len, data_buffer);
}

short swr_4428(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return chip_write(icdev, &sle4428, offset, len, data_buffer);
}

/* Reads len bytes into data_buffer, then len flags: 1 for each of them that is protected, 0 for the others. */
short rdwpb_4428(intptr_t icdev, short offset, short len, unsigned char *data_buffer)
{
    short st = chip_read(icdev, &sle4428, offset, len, data_buffer);

    if (st == 0)
        memcpy(data_buffer + len, prot4428 + offset, len);
    return st;
}

short wrwpb_4428(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return chip_protect(icdev, &sle4428, offset, len, data_buffer, 1);
}

short pwr_4428(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return chip_protect(icdev, &sle4428, offset, len, data_buffer, 0);
}

short csc_4428(intptr_t icdev, short len, const unsigned char *data_buffer)
{
    short st = chip_ready(icdev, &sle4428);

    return st ? st : code_check(&sc4428, data_buffer, len);
}

short wsc_4428(intptr_t icdev, short len, const unsigned char *data_buffer)
{
    short st = chip_ready(icdev, &sle4428);

    return st ? st : code_change(&sc4428, data_buffer, len);
}

short rsc_4428(intptr_t icdev, short len, unsigned char *data_buffer)
{
    short st = chip_ready(icdev, &sle4428);

    return st ? st : code_read(&sc4428, data_buffer, len);
}

short rsct_4428(intptr_t icdev, short *counter)
{
    short st = chip_ready(icdev, &sle4428);

    if (st == 0)
        *counter = sc4428.counter;
    return st;
}
