/* Part of the stand-in for the reader's native library hc_icrf32.dll: the magnetic stripe head and the cards read
 * for their holder's data: second-generation identity card, social security, health and bank cards. All their
 * data comes from the card file (text as it stands there, the ID card's chip number as hex); a card is present
 * while its number is there. hc_ID_GetPhoto_Bmp writes a blank placeholder picture. */
#include <stdio.h>
#include "hc_icrf32.h"

#define TRACK_SIZE 256
#define ID_FIELD 128
#define INFO_SIZE 64
#define PHOTO_WIDTH 102
#define PHOTO_HEIGHT 126

/* Tracks 1-3 from keys track1, track2, track3 (a missing one reads empty); no card when all three are missing. */
short read_magnetic_card(intptr_t icdev, unsigned char timeout, unsigned char *track1_len, unsigned char *track1_data,
                         unsigned char *track2_len, unsigned char *track2_data, unsigned char *track3_len,
                         unsigned char *track3_data)
{
    unsigned char *lens[3] = { track1_len, track2_len, track3_len };
    unsigned char *tracks[3] = { track1_data, track2_data, track3_data };
    char key[8];
    int i, n, found = 0;

    if (check_handle(icdev))
        return ERR_HANDLE;
    for (i = 0; i < 3; i++)
    {
        snprintf(key, sizeof key, "track%d", i + 1);
        n = card_value(key, (char *)tracks[i], TRACK_SIZE);
        found |= n >= 0;
        *lens[i] = (unsigned char)(n < 0 ? 0 : n);
    }
    return found ? 0 : ERR_NOCARD;
}

/* The identity card's fields as hc_ID_Read last read them. */
static const char *id_keys[] = { "id_name", "id_sex", "id_nation", "id_birthday", "id_address", "id_number",
                                 "id_department", "id_expiry" };
static char id_fields[8][ID_FIELD + 1];
static int id_read;

short hc_ID_Read(intptr_t icdev)
{
    int i;

    if (check_handle(icdev))
        return ERR_HANDLE;
    id_read = card_value("id_number", id_fields[5], sizeof id_fields[5]) >= 0;
    if (!id_read)
        return ERR_NOCARD;
    for (i = 0; i < 8; i++)
    {
        if (card_value(id_keys[i], id_fields[i], sizeof id_fields[i]) < 0)
            id_fields[i][0] = 0;
    }
    return 0;
}

/* Copies field i (without a terminating NUL) into out and its length in bytes into strLen. */
static short id_field(int i, unsigned char *out, int32_t *strLen)
{
    *strLen = 0;
    if (!id_read)
        return ERR_NOCARD;
    *strLen = (int32_t)strlen(id_fields[i]);
    memcpy(out, id_fields[i], *strLen);
    return 0;
}

short hc_ID_GetName(unsigned char *pName, int32_t *strLen)
{
    return id_field(0, pName, strLen);
}

short hc_ID_GetSex(unsigned char *pSex, int32_t *strLen)
{
    return id_field(1, pSex, strLen);
}

short hc_ID_GetNation(unsigned char *pNation, int32_t *strLen)
{
    return id_field(2, pNation, strLen);
}

short hc_ID_GetBirthday(unsigned char *pBirthday, int32_t *strLen)
{
    return id_field(3, pBirthday, strLen);
}

short hc_ID_GetAddress(unsigned char *pAddress, int32_t *strLen)
{
    return id_field(4, pAddress, strLen);
}

short hc_ID_GetNumber(unsigned char *pNumber, int32_t *strLen)
{
    return id_field(5, pNumber, strLen);
}

short hc_ID_GetDepartment(unsigned char *pDepartment, int32_t *strLen)
{
    return id_field(6, pDepartment, strLen);
}

short hc_ID_GetExpiryDate(unsigned char *pExpiryDate, int32_t *strLen)
{
    return id_field(7, pExpiryDate, strLen);
}

static void put32(unsigned char *p, uint32_t v)
{
    p[0] = (unsigned char)v;
    p[1] = (unsigned char)(v >> 8);
    p[2] = (unsigned char)(v >> 16);
    p[3] = (unsigned char)(v >> 24);
}

/* Writes a white 102x126 24-bit BMP, the size of the card's photo, to pPath ('\' taken as a separator). */
short hc_ID_GetPhoto_Bmp(const char *pPath)
{
    unsigned char head[54] = { 'B', 'M' }, row[(PHOTO_WIDTH * 3 + 3) / 4 * 4];
    char path[1024];
    FILE *f;
    int i, ok;

    if (!id_read)
        return ERR_NOCARD;
    snprintf(path, sizeof path, "%s", pPath);
    for (i = 0; path[i]; i++)
    {
        if (path[i] == '\\')
            path[i] = '/';
    }
    if ((f = fopen(path, "wb")) == NULL)
        return ERR_FILE;
    put32(head + 2, sizeof head + sizeof row * PHOTO_HEIGHT);
    put32(head + 10, sizeof head);
    put32(head + 14, 40);
    put32(head + 18, PHOTO_WIDTH);
    put32(head + 22, PHOTO_HEIGHT);
    head[26] = 1;
    head[28] = 24;
    put32(head + 34, sizeof row * PHOTO_HEIGHT);
    memset(row, 0xFF, sizeof row);
    ok = fwrite(head, sizeof head, 1, f) == 1;
    for (i = 0; i < PHOTO_HEIGHT; i++)
        ok &= fwrite(row, sizeof row, 1, f) == 1;
    ok &= fclose(f) == 0;
    return ok ? 0 : ERR_FILE;
}

/* The identity card chip's own number: 8 bytes from key id_card_number. */
short hc_ID_GetCardNumber(intptr_t icdev, unsigned char *IDCardNumber)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    memset(IDCardNumber, 0, 8);
    return card_hex("id_card_number", IDCardNumber, 8) < 0 ? ERR_NOCARD : 0;
}

/* Each field NUL-terminated, INFO_SIZE bytes at most, from keys ss_card_no, ss_name, ss_sex, ss_nation, ss_id and
 * ss_birthday (a missing one reads empty); no card without ss_card_no. */
short ReadSocialSecurityCardInfo(intptr_t icdev, unsigned char *cardNo, unsigned char *name, unsigned char *sex,
                                 unsigned char *nation, unsigned char *id, unsigned char *birthday)
{
    static const char *keys[] = { "ss_card_no", "ss_name", "ss_sex", "ss_nation", "ss_id", "ss_birthday" };
    unsigned char *fields[] = { cardNo, name, sex, nation, id, birthday };
    int i;

    if (check_handle(icdev))
        return ERR_HANDLE;
    for (i = 0; i < 6; i++)
    {
        if (card_value(keys[i], (char *)fields[i], INFO_SIZE) < 0)
            fields[i][0] = 0;
    }
    return cardNo[0] ? 0 : ERR_NOCARD;
}

/* The card number, NUL-terminated, INFO_SIZE bytes at most, from key; no card when the key is missing. */
static short card_number(intptr_t icdev, const char *key, unsigned char *number)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    number[0] = 0;
    return card_value(key, (char *)number, INFO_SIZE) < 0 ? ERR_NOCARD : 0;
}

short ReadHealthCardInfo(intptr_t icdev, unsigned char *cardNo)
{
    return card_number(icdev, "health_card_no", cardNo);
}

short hcReadBankCardNo(intptr_t icdev, unsigned char *bankNo)
{
    return card_number(icdev, "bank_card_no", bankNo);
}
