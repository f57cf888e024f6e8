/* Stand-in for the reader's native library hc_icrf32.dll: a plain model of the device and the cards that lie on
 * it, for running the suite without the hardware. Shared declarations of its parts. */
#ifndef HC_ICRF32_H
#define HC_ICRF32_H

#include <stdint.h>
#include <string.h>

/* Return codes; getErrMsg explains each one. */
#define ERR_PORT      -1   /* the port cannot be opened (the reader sits on USB port 100) */
#define ERR_HANDLE    -2   /* unknown device handle */
#define ERR_PARAM     -3   /* parameter, address or length out of range */
#define ERR_NOCARD    -4   /* no card of this kind answers (nothing for it in the card file) */
#define ERR_AUTH      -5   /* authentication with the key failed */
#define ERR_PASSWORD  -6   /* wrong password or security code */
#define ERR_LOCKED    -7   /* the area is locked or write protected */
#define ERR_COUNTER   -8   /* the error counter is used up: the card is locked */
#define ERR_NOAUTH    -9   /* the operation needs an authentication or a code presented first */
#define ERR_FILE      -10  /* a file cannot be written */
#define ERR_NONDEF    -11  /* the tag is not NDEF formatted */
#define ERR_COMMAND   -40  /* command not recognised */

/* 0 when icdev is a handle that hc_init returned and hc_exit has not closed, else ERR_HANDLE. */
short check_handle(intptr_t icdev);

/* Copies the card file's value of key into out (size bytes, NUL-terminated); returns its length, or -1 when the
 * file (named by HC_ICRF32_CARDS) or the key is missing. */
int card_value(const char *key, char *out, int size);

/* Reads the card file's value of key as hex bytes into out (at most size); returns the byte count, or -1. */
int card_hex(const char *key, unsigned char *out, int size);

/* A code the card compares what is presented with (security code, erase key, password): len bytes, all 0xFF until
 * changed. A wrong one lowers counter (none left: ERR_COUNTER), the right one restores it to max and counts as
 * presented until the next wrong one. */
struct code { unsigned char value[8]; int len; short max, counter; int presented; };

/* A memory card: present while its card-file key exists. On first use mem (size bytes) is filled with 0xFF, then
 * with the key's hex value from address 0, and init (when set) runs; after that it keeps what calls write. When
 * set, sc must be presented before a write, and prot flags the protected bytes among the first nprot (1 = protected). */
struct chip { const char *key; long size; unsigned char *mem; struct code *sc; unsigned char *prot; long nprot;
              void (*init)(void); int loaded; };

void code_init(struct code *k, int n, int len, short max);
short code_check(struct code *k, const unsigned char *data, int len);
short code_change(struct code *k, const unsigned char *data, int len);
short code_read(struct code *k, unsigned char *out, int len);

/* check_handle, then ERR_NOCARD unless the card is present; loads it on first use. */
short chip_ready(intptr_t icdev, struct chip *c);
/* ERR_PARAM unless offset..offset+len-1 lies within max bytes. */
short chip_range(long offset, long len, long max);
short chip_read(intptr_t icdev, struct chip *c, long offset, long len, unsigned char *buf);
short chip_write(intptr_t icdev, struct chip *c, long offset, long len, const unsigned char *data);

#endif
