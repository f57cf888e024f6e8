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

#endif
