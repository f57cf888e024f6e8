/* Part of the stand-in for the reader's native library hc_icrf32.dll: the AT88SC102, AT88SC1604, AT88SC1608 and
 * AT88SC153 cards in the contact slot. Each is present while its card-file key exists (at88sc102, at88sc1604,
 * at88sc1608, at88sc153), whose hex value is the memory's first bytes; the rest reads 0xFF until written. Codes,
 * erase keys and passwords start as all 0xFF bytes. What calls write is kept for the life of the process. */
#include "hc_icrf32.h"

/* AT88SC102 and AT88SC1604: application zones 1..zones of zone_size bytes. sc[0] is the security code (the 1604 has
 * sc[1..4] too, each zone's own) and ek[z] zone z's erase key. While a zone's read (rd) or write (pr) protection
 * stands, which clrrd and clrpr lift, reading or writing it needs sc[0] or its own code presented; erasing always
 * does. Writing only clears bits, erasing sets the bytes back to 0xFF. Once personalised (psnl, or fakefus mode 1)
 * erasing needs the zone's erase key presented too, and the erase keys can no longer be changed. */
struct zoned { struct chip chip; int zones; long zone_size; int codes; struct code sc[5], ek[5]; int pr[5], rd[5];
               int fuse, fake; };

static unsigned char mem102[2 * 64], mem1604[4 * 512];
static void init102(void);
static void init1604(void);
static struct zoned at102 = { { "at88sc102", sizeof mem102, mem102, NULL, NULL, 0, init102 }, 2, 64, 1 };
static struct zoned at1604 = { { "at88sc1604", sizeof mem1604, mem1604, NULL, NULL, 0, init1604 }, 4, 512, 5 };

static void guard(struct zoned *z)
{
    int i;

    for (i = 1; i <= z->zones; i++)
        z->pr[i] = z->rd[i] = 1;
}

static void init102(void)
{
    code_init(at102.sc, 1, 2, 4);
    code_init(&at102.ek[1], 1, 6, 8);
    code_init(&at102.ek[2], 1, 4, 8);
    guard(&at102);
}

static void init1604(void)
{
    code_init(at1604.sc, 5, 2, 4);
    code_init(&at1604.ek[1], 4, 2, 8);
    guard(&at1604);
}

/* chip_ready, then ERR_PARAM unless zone is one of the card's zones. */
static short zone_ready(intptr_t icdev, struct zoned *z, short zone)
{
    short st = chip_ready(icdev, &z->chip);

    return (st == 0 && (zone < 1 || zone > z->zones)) ? ERR_PARAM : st;
}

/* chip_ready, then ERR_PARAM unless index is one of the card's security codes. */
static short code_ready(intptr_t icdev, struct zoned *z, short index)
{
    short st = chip_ready(icdev, &z->chip);

    return (st == 0 && (index < 0 || index >= z->codes)) ? ERR_PARAM : st;
}

/* zone_ready and the range check; then ERR_NOAUTH when the zone is guarded (flags NULL, or its flag set) and
 * neither sc[0] nor its own code is presented. */
static short zone_access(intptr_t icdev, struct zoned *z, short zone, short offset, short len, const int *flags)
{
    short st = zone_ready(icdev, z, zone);

    if (st == 0)
        st = chip_range(offset, len, z->zone_size);
    if (st == 0 && (flags == NULL || flags[zone]) && !z->sc[0].presented && !(zone < z->codes && z->sc[zone].presented))
        st = ERR_NOAUTH;
    return st;
}

static short zone_read(intptr_t icdev, struct zoned *z, short zone, short offset, short len, unsigned char *buf)
{
    short st = zone_access(icdev, z, zone, offset, len, z->rd);

    if (st == 0)
        memcpy(buf, z->chip.mem + (zone - 1) * z->zone_size + offset, len);
    return st;
}

static short zone_write(intptr_t icdev, struct zoned *z, short zone, short offset, short len, const unsigned char *data)
{
    int i;
    short st = zone_access(icdev, z, zone, offset, len, z->pr);

    for (i = 0; st == 0 && i < len; i++)
        z->chip.mem[(zone - 1) * z->zone_size + offset + i] &= data[i];
    return st;
}

static short zone_erase(intptr_t icdev, struct zoned *z, short zone, short offset, short len)
{
    short st = zone_access(icdev, z, zone, offset, len, NULL);

    if (st == 0 && (z->fuse || z->fake) && !z->ek[zone].presented)
        st = ERR_NOAUTH;
    if (st == 0)
        memset(z->chip.mem + (zone - 1) * z->zone_size + offset, 0xFF, len);
    return st;
}

static short zone_csc(intptr_t icdev, struct zoned *z, short index, short len, const unsigned char *data)
{
    short st = code_ready(icdev, z, index);

    return st ? st : code_check(&z->sc[index], data, len);
}

static short zone_wsc(intptr_t icdev, struct zoned *z, short index, short len, const unsigned char *data)
{
    short st = code_ready(icdev, z, index);

    return st ? st : code_change(&z->sc[index], data, len);
}

static short zone_rsc(intptr_t icdev, struct zoned *z, short index, short len, unsigned char *buf)
{
    short st = code_ready(icdev, z, index);

    return st ? st : code_read(&z->sc[index], buf, len);
}

static short zone_rsct(intptr_t icdev, struct zoned *z, short index, short *counter)
{
    short st = code_ready(icdev, z, index);

    if (st == 0)
        *counter = z->sc[index].counter;
    return st;
}

static short zone_cesc(intptr_t icdev, struct zoned *z, short zone, short len, const unsigned char *data)
{
    short st = zone_ready(icdev, z, zone);

    return st ? st : code_check(&z->ek[zone], data, len);
}

static short zone_wesc(intptr_t icdev, struct zoned *z, short zone, short len, const unsigned char *data)
{
    short st = zone_ready(icdev, z, zone);

    if (st == 0 && (z->fuse || z->fake))
        st = ERR_LOCKED;
    return st ? st : code_change(&z->ek[zone], data, len);
}

static short zone_resc(intptr_t icdev, struct zoned *z, short zone, short len, unsigned char *buf)
{
    short st = zone_ready(icdev, z, zone);

    return st ? st : code_read(&z->ek[zone], buf, len);
}

static short zone_resct(intptr_t icdev, struct zoned *z, short zone, short *counter)
{
    short st = zone_ready(icdev, z, zone);

    if (st == 0)
        *counter = z->ek[zone].counter;
    return st;
}

/* Lifts the zone's write protection (flags z->pr) or read protection (z->rd); needs its code presented. */
static short zone_clear(intptr_t icdev, struct zoned *z, short zone, int *flags)
{
    short st = zone_access(icdev, z, zone, 0, 1, NULL);

    if (st == 0)
        flags[zone] = 0;
    return st;
}

static short zone_fakefus(intptr_t icdev, struct zoned *z, short mode)
{
    short st = chip_ready(icdev, &z->chip);

    if (st == 0)
        z->fake = mode;
    return st;
}

static short zone_psnl(intptr_t icdev, struct zoned *z)
{
    short st = chip_ready(icdev, &z->chip);

    if (st == 0)
        z->fuse = 1;
    return st;
}

short chk_102(intptr_t icdev)
{
    return chip_ready(icdev, &at102.chip);
}

short srd_102(intptr_t icdev, short zone, short offset, short len, unsigned char *data_buffer)
{
    return zone_read(icdev, &at102, zone, offset, len, data_buffer);
}

short swr_102(intptr_t icdev, short zone, short offset, short len, const unsigned char *data_buffer)
{
    return zone_write(icdev, &at102, zone, offset, len, data_buffer);
}

short ser_102(intptr_t icdev, short zone, short offset, short len)
{
    return zone_erase(icdev, &at102, zone, offset, len);
}

short csc_102(intptr_t icdev, short len, const unsigned char *data_buffer)
{
    return zone_csc(icdev, &at102, 0, len, data_buffer);
}

short rsc_102(intptr_t icdev, short len, unsigned char *data_buffer)
{
    return zone_rsc(icdev, &at102, 0, len, data_buffer);
}

short wsc_102(intptr_t icdev, short len, const unsigned char *data_buffer)
{
    return zone_wsc(icdev, &at102, 0, len, data_buffer);
}

short rsct_102(intptr_t icdev, short *counter)
{
    return zone_rsct(icdev, &at102, 0, counter);
}

short cesc_102(intptr_t icdev, short zone, short len, const unsigned char *data_buffer)
{
    return zone_cesc(icdev, &at102, zone, len, data_buffer);
}

short resc_102(intptr_t icdev, short zone, short len, unsigned char *data_buffer)
{
    return zone_resc(icdev, &at102, zone, len, data_buffer);
}

short wesc_102(intptr_t icdev, short zone, short len, const unsigned char *data_buffer)
{
    return zone_wesc(icdev, &at102, zone, len, data_buffer);
}

short resct_102(intptr_t icdev, short zone, short *counter)
{
    return zone_resct(icdev, &at102, zone, counter);
}

short clrpr_102(intptr_t icdev, short zone)
{
    return zone_clear(icdev, &at102, zone, at102.pr);
}

short clrrd_102(intptr_t icdev, short zone)
{
    return zone_clear(icdev, &at102, zone, at102.rd);
}

short fakefus_102(intptr_t icdev, short mode)
{
    return zone_fakefus(icdev, &at102, mode);
}

short psnl_102(intptr_t icdev)
{
    return zone_psnl(icdev, &at102);
}

short srd_1604(intptr_t icdev, short zone, short offset, short len, unsigned char *data_buffer)
{
    return zone_read(icdev, &at1604, zone, offset, len, data_buffer);
}

short swr_1604(intptr_t icdev, short zone, short offset, short len, const unsigned char *data_buffer)
{
    return zone_write(icdev, &at1604, zone, offset, len, data_buffer);
}

short ser_1604(intptr_t icdev, short zone, short offset, short len)
{
    return zone_erase(icdev, &at1604, zone, offset, len);
}

short csc_1604(intptr_t icdev, short zone, short len, const unsigned char *data_buffer)
{
    return zone_csc(icdev, &at1604, zone, len, data_buffer);
}

short rsc_1604(intptr_t icdev, short zone, short len, unsigned char *data_buffer)
{
    return zone_rsc(icdev, &at1604, zone, len, data_buffer);
}

short wsc_1604(intptr_t icdev, short zone, short len, const unsigned char *data_buffer)
{
    return zone_wsc(icdev, &at1604, zone, len, data_buffer);
}

short rsct_1604(intptr_t icdev, short zone, short *counter)
{
    return zone_rsct(icdev, &at1604, zone, counter);
}

short cesc_1604(intptr_t icdev, short zone, short len, const unsigned char *data_buffer)
{
    return zone_cesc(icdev, &at1604, zone, len, data_buffer);
}

short resc_1604(intptr_t icdev, short zone, short len, unsigned char *data_buffer)
{
    return zone_resc(icdev, &at1604, zone, len, data_buffer);
}

short wesc_1604(intptr_t icdev, short zone, short len, const unsigned char *data_buffer)
{
    return zone_wesc(icdev, &at1604, zone, len, data_buffer);
}

short resct_1604(intptr_t icdev, short zone, short *counter)
{
    return zone_resct(icdev, &at1604, zone, counter);
}

short clrpr_1604(intptr_t icdev, short zone)
{
    return zone_clear(icdev, &at1604, zone, at1604.pr);
}

short clrrd_1604(intptr_t icdev, short zone)
{
    return zone_clear(icdev, &at1604, zone, at1604.rd);
}

short fakefus_1604(intptr_t icdev, short mode)
{
    return zone_fakefus(icdev, &at1604, mode);
}

short psnl_1604(intptr_t icdev)
{
    return zone_psnl(icdev, &at1604);
}

/* AT88SC1608 and AT88SC153: mem holds the configuration zone (config bytes, the first 8 the answer to reset), then
 * user zones 0..zones-1 of zone_size bytes. pw[s][rw] is password set s's write (rw 0) or read (rw 1) password, 3
 * bytes with 8 attempts; writing user zone z needs the write password of set z % sets presented, and a reset takes
 * the presented passwords back. ar[z] is zone z's access register. Fuse bit 0 is the personalisation fuse: once it
 * is blown the configuration zone, access registers and DCR can no longer be written. */
struct crypto { struct chip chip; long config; int zones; long zone_size; int sets; struct code pw[8][2];
                unsigned char ar[8], dcr, fuse; };

static unsigned char mem1608[128 + 8 * 256], mem153[64 + 3 * 64];
static void init1608(void);
static void init153(void);
static struct crypto at1608 = { { "at88sc1608", sizeof mem1608, mem1608, NULL, NULL, 0, init1608 }, 128, 8, 256, 8 };
static struct crypto at153 = { { "at88sc153", sizeof mem153, mem153, NULL, NULL, 0, init153 }, 64, 3, 64, 2 };

static void init1608(void)
{
    code_init(&at1608.pw[0][0], 8 * 2, 3, 8);
    memset(at1608.ar, 0xFF, sizeof at1608.ar);
}

static void init153(void)
{
    code_init(&at153.pw[0][0], 2 * 2, 3, 8);
    memset(at153.ar, 0xFF, sizeof at153.ar);
    at153.dcr = 0xFF;
}

static short crypto_reset(intptr_t icdev, struct crypto *c, short len, unsigned char *buf)
{
    int i;
    short st = chip_ready(icdev, &c->chip);

    if (st == 0)
        st = chip_range(0, len, 8);
    if (st)
        return st;
    memcpy(buf, c->chip.mem, len);
    for (i = 0; i < c->sets * 2; i++)
        c->pw[i / 2][i % 2].presented = 0;
    return 0;
}

/* chip_ready, then ERR_PARAM unless zone is one of the user zones and offset..offset+len-1 lies in it. */
static short user_ready(intptr_t icdev, struct crypto *c, short zone, short offset, short len)
{
    short st = chip_ready(icdev, &c->chip);

    if (st == 0 && (zone < 0 || zone >= c->zones))
        st = ERR_PARAM;
    return st ? st : chip_range(offset, len, c->zone_size);
}

static short user_read(intptr_t icdev, struct crypto *c, short zone, short offset, short len, unsigned char *buf)
{
    short st = user_ready(icdev, c, zone, offset, len);

    if (st == 0)
        memcpy(buf, c->chip.mem + c->config + zone * c->zone_size + offset, len);
    return st;
}

static short user_write(intptr_t icdev, struct crypto *c, short zone, short offset, short len,
                        const unsigned char *data)
{
    short st = user_ready(icdev, c, zone, offset, len);

    if (st == 0 && !c->pw[zone % c->sets][0].presented)
        st = ERR_NOAUTH;
    if (st == 0)
        memcpy(c->chip.mem + c->config + zone * c->zone_size + offset, data, len);
    return st;
}

static short config_read(intptr_t icdev, struct crypto *c, short offset, short len, unsigned char *buf)
{
    short st = chip_ready(icdev, &c->chip);

    if (st == 0)
        st = chip_range(offset, len, c->config);
    return st ? st : chip_read(icdev, &c->chip, offset, len, buf);
}

/* chip_ready, then ERR_LOCKED once the personalisation fuse is blown. */
static short config_open(intptr_t icdev, struct crypto *c)
{
    short st = chip_ready(icdev, &c->chip);

    return (st == 0 && (c->fuse & 1)) ? ERR_LOCKED : st;
}

static short config_write(intptr_t icdev, struct crypto *c, short offset, short len, const unsigned char *data)
{
    short st = config_open(icdev, c);

    if (st == 0)
        st = chip_range(offset, len, c->config);
    return st ? st : chip_write(icdev, &c->chip, offset, len, data);
}

/* chip_ready, then the password of set and rw in *k, or ERR_PARAM when there is none. */
static short password(intptr_t icdev, struct crypto *c, short set, short rw, struct code **k)
{
    short st = chip_ready(icdev, &c->chip);

    if (st == 0 && (set < 0 || set >= c->sets || rw < 0 || rw > 1))
        st = ERR_PARAM;
    if (st == 0)
        *k = &c->pw[set][rw];
    return st;
}

static short pw_check(intptr_t icdev, struct crypto *c, short set, short rw, short len, const unsigned char *data)
{
    struct code *k;
    short st = password(icdev, c, set, rw, &k);

    return st ? st : code_check(k, data, len);
}

static short pw_change(intptr_t icdev, struct crypto *c, short set, short rw, short len, const unsigned char *data)
{
    struct code *k;
    short st = password(icdev, c, set, rw, &k);

    return st ? st : code_change(k, data, len);
}

static short pw_read(intptr_t icdev, struct crypto *c, short set, short rw, short len, unsigned char *buf)
{
    struct code *k;
    short st = password(icdev, c, set, rw, &k);

    return st ? st : code_read(k, buf, len);
}

static short pw_counter(intptr_t icdev, struct crypto *c, short set, short rw, unsigned char *counter)
{
    struct code *k;
    short st = password(icdev, c, set, rw, &k);

    if (st == 0)
        *counter = (unsigned char)k->counter;
    return st;
}

static short ar_read(intptr_t icdev, struct crypto *c, short zone, unsigned char *ar)
{
    short st = chip_ready(icdev, &c->chip);

    if (st == 0 && (zone < 0 || zone >= c->zones))
        st = ERR_PARAM;
    if (st == 0)
        *ar = c->ar[zone];
    return st;
}

static short ar_write(intptr_t icdev, struct crypto *c, short zone, const unsigned char *ar)
{
    short st = config_open(icdev, c);

    if (st == 0 && (zone < 0 || zone >= c->zones))
        st = ERR_PARAM;
    if (st == 0)
        c->ar[zone] = ar[0];
    return st;
}

static short fuse_read(intptr_t icdev, struct crypto *c, unsigned char *fuse)
{
    short st = chip_ready(icdev, &c->chip);

    if (st == 0)
        *fuse = c->fuse;
    return st;
}

/* Blows the fuses whose bits are set in fuses; a blown fuse stays blown. */
static short fuse_blow(intptr_t icdev, struct crypto *c, unsigned char fuses)
{
    short st = chip_ready(icdev, &c->chip);

    if (st == 0)
        c->fuse |= fuses;
    return st;
}

short reset_1608(intptr_t icdev, short len, unsigned char *data_buffer)
{
    return crypto_reset(icdev, &at1608, len, data_buffer);
}

short srd_1608(intptr_t icdev, short zone, short offset, short len, unsigned char *data_buffer)
{
    return user_read(icdev, &at1608, zone, offset, len, data_buffer);
}

short swr_1608(intptr_t icdev, short zone, short offset, short len, const unsigned char *data_buffer)
{
    return user_write(icdev, &at1608, zone, offset, len, data_buffer);
}

short srdconfig_1608(intptr_t icdev, short offset, short len, unsigned char *data_buffer)
{
    return config_read(icdev, &at1608, offset, len, data_buffer);
}

short swrconfig_1608(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return config_write(icdev, &at1608, offset, len, data_buffer);
}

short csc_1608(intptr_t icdev, short zone, short len, short rw, const unsigned char *data_buffer)
{
    return pw_check(icdev, &at1608, zone, rw, len, data_buffer);
}

short wsc_1608(intptr_t icdev, short zone, short len, short rw, const unsigned char *data_buffer)
{
    return pw_change(icdev, &at1608, zone, rw, len, data_buffer);
}

short rsc_1608(intptr_t icdev, short zone, short len, short rw, unsigned char *data_buffer)
{
    return pw_read(icdev, &at1608, zone, rw, len, data_buffer);
}

short rsct_1608(intptr_t icdev, short zone, short len, short rw, unsigned char *data_buffer)
{
    return pw_counter(icdev, &at1608, zone, rw, data_buffer);
}

short rac_1608(intptr_t icdev, short zone, short len, unsigned char *data_buffer)
{
    return ar_read(icdev, &at1608, zone, data_buffer);
}

short wac_1608(intptr_t icdev, short zone, short len, const unsigned char *data_buffer)
{
    return ar_write(icdev, &at1608, zone, data_buffer);
}

short srfus_1608(intptr_t icdev, short len, unsigned char *data_buffer)
{
    return fuse_read(icdev, &at1608, data_buffer);
}

short psnl_1608(intptr_t icdev)
{
    return fuse_blow(icdev, &at1608, 1);
}

short reset_153(intptr_t icdev, short len, unsigned char *data_buffer)
{
    return crypto_reset(icdev, &at153, len, data_buffer);
}

short srd_153(intptr_t icdev, short zone, short offset, short len, unsigned char *data_buffer)
{
    return user_read(icdev, &at153, zone, offset, len, data_buffer);
}

short swr_153(intptr_t icdev, short zone, short offset, short len, const unsigned char *data_buffer)
{
    return user_write(icdev, &at153, zone, offset, len, data_buffer);
}

short srdconfig_153(intptr_t icdev, short offset, short len, unsigned char *data_buffer)
{
    return config_read(icdev, &at153, offset, len, data_buffer);
}

short swrconfig_153(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    return config_write(icdev, &at153, offset, len, data_buffer);
}

short csc_153(intptr_t icdev, short psw_set, short rw, short len, const unsigned char *data_buffer)
{
    return pw_check(icdev, &at153, psw_set, rw, len, data_buffer);
}

short wsc_153(intptr_t icdev, short psw_set, short rw, short len, const unsigned char *data_buffer)
{
    return pw_change(icdev, &at153, psw_set, rw, len, data_buffer);
}

short rsc_153(intptr_t icdev, short psw_set, short rw, short len, unsigned char *data_buffer)
{
    return pw_read(icdev, &at153, psw_set, rw, len, data_buffer);
}

short rsct_153(intptr_t icdev, short psw_set, short rw, short len, unsigned char *data_buffer)
{
    return pw_counter(icdev, &at153, psw_set, rw, data_buffer);
}

short rac_153(intptr_t icdev, short zone, short len, unsigned char *data_buffer)
{
    return ar_read(icdev, &at153, zone, data_buffer);
}

short wac_153(intptr_t icdev, short zone, short len, const unsigned char *data_buffer)
{
    return ar_write(icdev, &at153, zone, data_buffer);
}

short rdcr_153(intptr_t icdev, short len, unsigned char *data_buffer)
{
    short st = chip_ready(icdev, &at153.chip);

    if (st == 0)
        *data_buffer = at153.dcr;
    return st;
}

short wdcr_153(intptr_t icdev, short len, const unsigned char *data_buffer)
{
    short st = config_open(icdev, &at153);

    if (st == 0)
        at153.dcr = data_buffer[0];
    return st;
}

short srfus_153(intptr_t icdev, short len, unsigned char *data_buffer)
{
    return fuse_read(icdev, &at153, data_buffer);
}

short swfus_153(intptr_t icdev, unsigned char data_fus)
{
    return fuse_blow(icdev, &at153, data_fus);
}

short psnl_153(intptr_t icdev)
{
    return fuse_blow(icdev, &at153, 1);
}
