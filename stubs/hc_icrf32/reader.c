/* Stand-in for the reader's native library hc_icrf32.dll: the reader itself (connection, identity, EEPROM, USB
 * number, RF field) and its error messages. What a call writes is kept for the life of the process; what no call can
 * write comes from the key=value card file named by the environment variable HC_ICRF32_CARDS. */
#include <stdio.h>
#include <stdlib.h>
#include "hc_icrf32.h"

#define READER_PORT 100
#define MAX_HANDLES 8
#define EEPROM_SIZE 1024

static int open_handles[MAX_HANDLES + 1];
static unsigned char eeprom[EEPROM_SIZE];
static unsigned int baud_rate = 115200;
static int usb_number;
static int rf_on = 1;
static unsigned char protocol;
static unsigned char reader_mode; /* 0 passive, 1 active */

short check_handle(intptr_t icdev)
{
    return (icdev > 0 && icdev <= MAX_HANDLES && open_handles[icdev]) ? 0 : ERR_HANDLE;
}

int card_value(const char *key, char *out, int size)
{
    const char *path = getenv("HC_ICRF32_CARDS");
    char line[1024];
    size_t klen = strlen(key);
    FILE *f;
    int found = -1;

    if (path == NULL || (f = fopen(path, "r")) == NULL)
        return -1;
    while (found < 0 && fgets(line, sizeof line, f) != NULL)
    {
        if (strncmp(line, key, klen) == 0 && line[klen] == '=')
        {
            line[strcspn(line, "\r\n")] = 0;
            snprintf(out, size, "%s", line + klen + 1);
            found = (int)strlen(out);
        }
    }
    fclose(f);
    return found;
}

int card_hex(const char *key, unsigned char *out, int size)
{
    char text[1024];
    int n = 0;
    unsigned int byte;

    if (card_value(key, text, sizeof text) < 0)
        return -1;
    while (n < size && text[2 * n] && sscanf(text + 2 * n, "%2x", &byte) == 1)
        out[n++] = (unsigned char)byte;
    return n;
}

intptr_t hc_init(short port, unsigned int baud)
{
    int h;

    if (port != READER_PORT)
        return ERR_PORT;
    for (h = 1; h <= MAX_HANDLES; h++)
    {
        if (!open_handles[h])
        {
            open_handles[h] = 1;
            baud_rate = baud;
            return h;
        }
    }
    return ERR_PORT;
}

short hc_exit(intptr_t icdev)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    open_handles[icdev] = 0;
    return 0;
}

/* len 0 asks for the whole version text, NUL-terminated. */
short srd_ver(intptr_t icdev, short len, unsigned char *data_buffer)
{
    static const char version[] = "HC-STANDIN V01.000";

    if (check_handle(icdev))
        return ERR_HANDLE;
    if (len < 0 || len > (short)sizeof version)
        return ERR_PARAM;
    if (len == 0)
        len = sizeof version;
    memcpy(data_buffer, version, len);
    return 0;
}

short srd_snr(intptr_t icdev, short len, unsigned char *data_buffer)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    if (len <= 0)
        return ERR_PARAM;
    memset(data_buffer, 0, len);
    return card_hex("snr", data_buffer, len) < 0 ? ERR_NOCARD : 0;
}

short dv_beep(intptr_t icdev, short time)
{
    return check_handle(icdev);
}

short set_baud(intptr_t icdev, unsigned int baud)
{
    static const unsigned int rates[] = { 9600, 19200, 38400, 57600, 115200 };
    size_t i;

    if (check_handle(icdev))
        return ERR_HANDLE;
    for (i = 0; i < sizeof rates / sizeof rates[0]; i++)
    {
        if (rates[i] == baud)
        {
            baud_rate = baud;
            return 0;
        }
    }
    return ERR_PARAM;
}

/* state: 1 while the RF field is on, 0 while it is off. */
short get_status(intptr_t icdev, short *state)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    *state = (short)rf_on;
    return 0;
}

short swr_eeprom(intptr_t icdev, short offset, short len, const unsigned char *data_buffer)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    if (offset < 0 || len <= 0 || offset + len > EEPROM_SIZE)
        return ERR_PARAM;
    memcpy(eeprom + offset, data_buffer, len);
    return 0;
}

short srd_eeprom(intptr_t icdev, short offset, short len, unsigned char *data_buffer)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    if (offset < 0 || len <= 0 || offset + len > EEPROM_SIZE)
        return ERR_PARAM;
    memcpy(data_buffer, eeprom + offset, len);
    return 0;
}

short set_usb_number(intptr_t icdev, int32_t number)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    usb_number = number;
    return 0;
}

short get_usb_number(intptr_t icdev, int32_t *number)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    *number = usb_number;
    return 0;
}

short turn_on(intptr_t icdev)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    rf_on = 1;
    return 0;
}

short turn_off(intptr_t icdev)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    rf_on = 0;
    return 0;
}

/* Switches the field off for _Msec milliseconds, which the stand-in does not wait for, and on again. */
short rf_reset(intptr_t icdev, unsigned short _Msec)
{
    return turn_on(icdev);
}

short rf_select_protocal(intptr_t icdev, unsigned char protype)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    protocol = protype;
    return 0;
}

/* rw 0 reads the mode (0 passive, 1 active) into rap; rw 1 sets it to wap first. */
short dv_convert(intptr_t icdev, unsigned char rw, unsigned char *rap, unsigned char wap)
{
    if (check_handle(icdev))
        return ERR_HANDLE;
    if (rw)
        reader_mode = wap;
    *rap = reader_mode;
    return 0;
}

/* Writes the text of st into byMsg, Chinese for lg 0 and English otherwise; returns its length in bytes. */
unsigned short getErrMsg(short st, int32_t lg, unsigned char *byMsg)
{
    static const struct { short code; const char *zh; const char *en; } messages[] = {
        { 0, "操作成功", "Success" },
        { ERR_PORT, "端口打开失败", "Failed to open the port" },
        { ERR_HANDLE, "无效的设备句柄", "Invalid device handle" },
        { ERR_PARAM, "参数错误", "Invalid parameter" },
        { ERR_NOCARD, "无卡", "No card" },
        { ERR_AUTH, "密钥认证失败", "Authentication failed" },
        { ERR_PASSWORD, "密码错误", "Wrong password" },
        { ERR_LOCKED, "数据已锁定，不能写入", "Locked, cannot be written" },
        { ERR_COUNTER, "密码错误次数已用完，卡已锁死", "Error counter used up, card locked" },
        { ERR_NOAUTH, "未认证或未校验密码", "Not authenticated" },
        { ERR_FILE, "文件写入失败", "Failed to write the file" },
        { ERR_NONDEF, "标签未格式化为NDEF", "The tag is not NDEF formatted" },
        { ERR_COMMAND, "不能识别的命令", "Unrecognized command" },
    };
    const char *text = lg == 0 ? "未知错误" : "Unknown error";
    size_t i;

    for (i = 0; i < sizeof messages / sizeof messages[0]; i++)
    {
        if (messages[i].code == st)
            text = lg == 0 ? messages[i].zh : messages[i].en;
    }
    strcpy((char *)byMsg, text);
    return (unsigned short)strlen(text);
}
