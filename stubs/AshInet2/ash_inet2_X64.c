/*
 * Stand-in for the vendor's registration library ash_inet2_X64.dll (a licence and registration check),
 * built as libash_inet2_X64.so, which Mono finds for "ash_inet2_X64.dll". It keeps the settings it is
 * given, but no registration service can be reached from it: ainet_StartAllChecks always refuses
 * (answers CloseApp), the registration manager is never initialised and it offers no menu items.
 */
#include <stddef.h>
#include <stdint.h>

enum AinetResult { Ok = 0, CloseApp, NothingToDo, Error, Aborted, InvalidConfiguration, NoLangPack,
                   RestartApplication, True, False };

static int version, options;

int ainet_Init(int nVersion) { version = nVersion; return 1; }
void ainet_SetOption(int nOption, int bActivate) { options = bActivate ? (options | nOption) : (options & ~nOption); }
void ainet_SetBaseFolder(const uint16_t *sBaseFolder) { (void)sBaseFolder; }
void ainet_SetProductID(const uint16_t *sProduct) { (void)sProduct; }
void ainet_SetProductVersion(const uint16_t *sVersion) { (void)sVersion; }
void ainet_SetProductName(const uint16_t *sName) { (void)sName; }
void ainet_SetProductLang(const uint16_t *sLang) { (void)sLang; }
void ainet_SetRegistryKey(uintptr_t hBaseKey, const uint16_t *sKey) { (void)hBaseKey; (void)sKey; }
void ainet_SetUserRegistryKey(uintptr_t hBaseKey, const uint16_t *sKey) { (void)hBaseKey; (void)sKey; }
void ainet_SetRegisterRegistryKey(uintptr_t hBaseKey, const uint16_t *sKey) { (void)hBaseKey; (void)sKey; }
void ainet_SetSystemRegistryKey(uintptr_t hBaseKey, const uint16_t *sKey) { (void)hBaseKey; (void)sKey; }

/* The registration manager cannot be set up: there is no registration service. */
int ainet_InitRegistrationManager(const uint16_t *sSecret, const uint16_t *sKeyVersion, const uint16_t *sKeyID,
                                  const uint16_t *sVal1, const uint16_t *sVal2, const uint16_t *sVal3)
{
    (void)sSecret; (void)sKeyVersion; (void)sKeyID; (void)sVal1; (void)sVal2; (void)sVal3;
    return 0;
}

/* The check of the registration always refuses: the program is to close. */
int ainet_StartAllChecks(void *hParentWnd) { (void)hParentWnd; return CloseApp; }

int ainet_OpenWebTargetInBrowser(const uint16_t *target) { (void)target; return 0; }
void ainet_Shutdown(void *hParentWnd) { (void)hParentWnd; }
void ainet_Destroy(void) { version = 0; options = 0; }
int ainet_GetMenuItemsCount(int menu) { (void)menu; return 0; }
int ainet_GetMenuItemsID(int menu, int nIndex) { (void)menu; (void)nIndex; return 0; }
void *ainet_GetMenuItemsText(int menu, int nIndex) { (void)menu; (void)nIndex; return NULL; }
void *ainet_GetMenuItemsImage(int menu, int nIndex) { (void)menu; (void)nIndex; return NULL; }
int ainet_ProcessMenuItem(void *hParentWnd, int nID) { (void)hParentWnd; (void)nID; return Error; }
void *ainet_GetProductDisplayVersion(const uint16_t *sVersion) { (void)sVersion; return NULL; }
void ainet_FreeString(void *sBuffer) { (void)sBuffer; }
void ainet_FreeWideString(void *sBuffer) { (void)sBuffer; }
