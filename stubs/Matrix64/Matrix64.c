/*
 * Stand-in for the Matrix64.dll dongle driver library (Hardlock Matrix API, 64-bit) that
 * MatrixAPI calls through DllImport. No dongle device exists here: the API initialises and
 * releases, no driver is installed (driver versions 0), no port holds a key (count 0, find 0), and
 * every call that needs a key fails with MATRIX_NO_DONGLE without touching the caller's data.
 * Built by .ci/run as bin/libMatrix64.so, which Mono loads for "Matrix64.dll".
 */
#include <stdint.h>

#define MATRIX_OK 0
#define MATRIX_NO_DONGLE (-1)

int16_t Init_MatrixAPI(void) { return MATRIX_OK; }
int16_t Release_MatrixAPI(void) { return MATRIX_OK; }

int32_t GetVersionAPI(void) { return 0; }
int32_t GetVersionDRV(void) { return 0; }
int32_t GetVersionDRV_USB(void) { return 0; }

/* No parallel-port dongle: there is no printer activity to pause or resume. */
int16_t PausePrinterActivity(void) { return MATRIX_OK; }
int16_t ResumePrinterActivity(void) { return MATRIX_OK; }

int16_t GetPortAdr(int16_t port) { (void)port; return 0; }

int16_t Dongle_Find(void) { return 0; }
int16_t Dongle_Count(int16_t port) { (void)port; return 0; }

int32_t Dongle_Version(int16_t nr, int16_t port) { (void)nr; (void)port; return MATRIX_NO_DONGLE; }
int16_t Dongle_Model(int16_t nr, int16_t port) { (void)nr; (void)port; return MATRIX_NO_DONGLE; }
int16_t Dongle_MemSize(int16_t nr, int16_t port) { (void)nr; (void)port; return MATRIX_NO_DONGLE; }

int16_t Dongle_ReadData(int32_t user, int64_t *data, int16_t max, int16_t nr, int16_t port)
{ (void)user; (void)data; (void)max; (void)nr; (void)port; return MATRIX_NO_DONGLE; }
int16_t Dongle_ReadDataEx(int32_t user, int64_t *data, int16_t fpos, int16_t max, int16_t nr, int16_t port)
{ (void)user; (void)data; (void)fpos; (void)max; (void)nr; (void)port; return MATRIX_NO_DONGLE; }
int16_t Dongle_WriteData(int32_t user, int64_t *data, int16_t max, int16_t nr, int16_t port)
{ (void)user; (void)data; (void)max; (void)nr; (void)port; return MATRIX_NO_DONGLE; }
int16_t Dongle_WriteDataEx(int32_t user, int64_t *data, int16_t fpos, int16_t max, int16_t nr, int16_t port)
{ (void)user; (void)data; (void)fpos; (void)max; (void)nr; (void)port; return MATRIX_NO_DONGLE; }
int16_t Dongle_WriteKey(int32_t user, int32_t *key, int16_t nr, int16_t port)
{ (void)user; (void)key; (void)nr; (void)port; return MATRIX_NO_DONGLE; }
int32_t Dongle_ReadSerNr(int32_t user, int16_t nr, int16_t port)
{ (void)user; (void)nr; (void)port; return MATRIX_NO_DONGLE; }
int16_t Dongle_EncryptData(int32_t user, int32_t *block, int16_t nr, int16_t port)
{ (void)user; (void)block; (void)nr; (void)port; return MATRIX_NO_DONGLE; }
int16_t Dongle_DecryptData(int32_t user, int32_t *block, int16_t nr, int16_t port)
{ (void)user; (void)block; (void)nr; (void)port; return MATRIX_NO_DONGLE; }

/* The network settings are accepted; no licence server answers a log-in. */
int16_t SetConfig_MatrixNet(int16_t access, const char *file) { (void)access; (void)file; return MATRIX_OK; }
int16_t LogIn_MatrixNet(int32_t user, int16_t slot, int16_t nr) { (void)user; (void)slot; (void)nr; return MATRIX_NO_DONGLE; }
int16_t LogOut_MatrixNet(int32_t user, int16_t slot, int16_t nr) { (void)user; (void)slot; (void)nr; return MATRIX_NO_DONGLE; }
