/* Stand-in for winscard.dll: the PC/SC service with one reader and the band lying on it.
 * It is not the real service and drives no device. At every call it reads the text file that
 * the environment variable SCARD_STANDIN names: line 1 is the reader's name (none: no reader),
 * line 2 the UID of the band on it in hex (none: no band).
 * Build: gcc -shared -fPIC -o stubs/libwinscard.so stubs/winscard.c */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define SCARD_S_SUCCESS 0
#define SCARD_E_INSUFFICIENT_BUFFER ((int32_t)0x80100008)
#define SCARD_E_UNKNOWN_READER ((int32_t)0x80100009)
#define SCARD_E_NO_SMARTCARD ((int32_t)0x8010000C)
#define SCARD_E_NO_READERS_AVAILABLE ((int32_t)0x8010002E)

typedef struct { uint32_t dwProtocol, cbPciLength; } SCARD_IO_REQUEST;

/* Reads the reader's name and the band's UID; either is left empty when the file lacks it. */
static void read_standin(char *reader, size_t reader_size, unsigned char *uid, size_t *uid_len)
{
    char line[256] = "";
    const char *path = getenv("SCARD_STANDIN");
    FILE *f = path ? fopen(path, "r") : NULL;
    unsigned int byte;

    reader[0] = '\0';
    *uid_len = 0;
    if (!f)
        return;
    if (fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = '\0';
        snprintf(reader, reader_size, "%s", line);
    }
    if (fgets(line, sizeof line, f))
        for (char *p = line; *uid_len < 32 && sscanf(p, "%2x", &byte) == 1; p += 2)
            uid[(*uid_len)++] = (unsigned char)byte;
    fclose(f);
}

int32_t SCardEstablishContext(uint32_t dwScope, const void *pvReserved1, const void *pvReserved2, uintptr_t *phContext)
{
    *phContext = 1;
    return SCARD_S_SUCCESS;
}

/* The stand-in keeps nothing per context or card, so releasing and disconnecting free nothing. */
int32_t SCardReleaseContext(uintptr_t hContext)
{
    return SCARD_S_SUCCESS;
}

int32_t SCardListReadersA(uintptr_t hContext, const char *mszGroups, char *mszReaders, uint32_t *pcchReaders)
{
    char reader[256];
    unsigned char uid[32];
    size_t uid_len, needed;

    read_standin(reader, sizeof reader, uid, &uid_len);
    if (!reader[0])
        return SCARD_E_NO_READERS_AVAILABLE;
    needed = strlen(reader) + 2;
    if (mszReaders) {
        if (*pcchReaders < needed)
            return SCARD_E_INSUFFICIENT_BUFFER;
        memcpy(mszReaders, reader, needed - 1);
        mszReaders[needed - 1] = '\0';
    }
    *pcchReaders = (uint32_t)needed;
    return SCARD_S_SUCCESS;
}

int32_t SCardConnectA(uintptr_t hContext, const char *szReader, uint32_t dwShareMode,
                      uint32_t dwPreferredProtocols, uintptr_t *phCard, uint32_t *pdwActiveProtocol)
{
    char reader[256];
    unsigned char uid[32];
    size_t uid_len;

    read_standin(reader, sizeof reader, uid, &uid_len);
    if (!reader[0] || strcmp(reader, szReader) != 0)
        return SCARD_E_UNKNOWN_READER;
    if (uid_len == 0)
        return SCARD_E_NO_SMARTCARD;
    *phCard = 1;
    *pdwActiveProtocol = (dwPreferredProtocols & 2) ? 2 : 1;
    return SCARD_S_SUCCESS;
}

int32_t SCardDisconnect(uintptr_t hCard, uint32_t dwDisposition)
{
    return SCARD_S_SUCCESS;
}

/* FF CA 00 00 00 (get the UID) answers the UID's bytes then 90 00; any other command 6D 00. */
int32_t SCardTransmit(uintptr_t hCard, const SCARD_IO_REQUEST *pioSendPci, const unsigned char *pbSendBuffer,
                      uint32_t cbSendLength, SCARD_IO_REQUEST *pioRecvPci, unsigned char *pbRecvBuffer,
                      uint32_t *pcbRecvLength)
{
    static const unsigned char get_uid[] = {0xFF, 0xCA, 0x00, 0x00, 0x00};
    char reader[256];
    unsigned char answer[34];
    size_t answer_len = 2, uid_len;

    read_standin(reader, sizeof reader, answer, &uid_len);
    if (uid_len == 0)
        return SCARD_E_NO_SMARTCARD;
    if (cbSendLength == sizeof get_uid && memcmp(pbSendBuffer, get_uid, sizeof get_uid) == 0) {
        answer[uid_len] = 0x90;
        answer[uid_len + 1] = 0x00;
        answer_len = uid_len + 2;
    } else {
        answer[0] = 0x6D;
        answer[1] = 0x00;
    }
    if (*pcbRecvLength < answer_len) {
        *pcbRecvLength = (uint32_t)answer_len;
        return SCARD_E_INSUFFICIENT_BUFFER;
    }
    memcpy(pbRecvBuffer, answer, answer_len);
    *pcbRecvLength = (uint32_t)answer_len;
    return SCARD_S_SUCCESS;
}
