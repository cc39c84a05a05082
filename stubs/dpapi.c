/* Stand-in for Windows DPAPI under Mono: CryptUnprotectData (built as libcrypt32.so) and
 * LocalFree (built as libkernel32.so), for the DllImports of 001_part/src/Program.cs.
 * It unprotects only blobs in its own protected form, made by make_crypt_db.py:
 * the 10 bytes "DPAPI-STUB" followed by the data, each byte XORed with 0x5A.
 * Anything else fails with ERROR_INVALID_DATA (13), as DPAPI does on a foreign blob. */
#include <errno.h>
#include <stdlib.h>
#include <string.h>

typedef struct { unsigned int cbData; unsigned char *pbData; } DATA_BLOB;

#define MAGIC "DPAPI-STUB"
#define MAGIC_LEN 10

int CryptUnprotectData(DATA_BLOB *in, const void *descr, void *entropy, void *reserved,
                       void *prompt, int flags, DATA_BLOB *out)
{
    if (in == NULL || out == NULL || in->cbData < MAGIC_LEN || memcmp(in->pbData, MAGIC, MAGIC_LEN) != 0) {
        errno = 13;
        return 0;
    }
    out->cbData = in->cbData - MAGIC_LEN;
    out->pbData = malloc(out->cbData ? out->cbData : 1);
    for (unsigned int i = 0; i < out->cbData; i++)
        out->pbData[i] = in->pbData[MAGIC_LEN + i] ^ 0x5A;
    return 1;
}

void *LocalFree(void *mem)
{
    free(mem);
    return NULL;
}
