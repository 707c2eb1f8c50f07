/*
 * Stand-in for the vendor's registration library ash_inet2_X64.dll (a licence and registration check),
 * built as libash_inet2_X64.so, which Mono finds for "ash_inet2_X64.dll". It keeps the settings it is
 * given, but no registration service can be reached from it: ainet_StartAllChecks always refuses
 * (answers CloseApp) and the registration manager is never initialised. Its deferred menu (the program's
 * Online menu) lists the product's web links; it opens none of them (ainet_ProcessMenuItem answers Error).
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
/* The web links of the deferred menu (menu type DeferredCustom = 4) by their menu ids: homepage, products,
 * support, a separator (None), newsletter and today's offers. */
enum { DeferredCustom = 4 };
static const struct { int id; const uint16_t *text; } webLinks[] = {
    { 7, (const uint16_t *)u"Homepage" }, { 8, (const uint16_t *)u"Products" }, { 9, (const uint16_t *)u"Support" },
    { 13, (const uint16_t *)u"" }, { 6, (const uint16_t *)u"Newsletter" }, { 5, (const uint16_t *)u"Today's offers" },
};
#define WEB_LINKS ((int)(sizeof webLinks / sizeof webLinks[0]))

int ainet_GetMenuItemsCount(int menu) { return menu == DeferredCustom ? WEB_LINKS : 0; }
int ainet_GetMenuItemsID(int menu, int nIndex)
{
    return menu == DeferredCustom && nIndex >= 0 && nIndex < WEB_LINKS ? webLinks[nIndex].id : 0;
}
void *ainet_GetMenuItemsText(int menu, int nIndex)
{
    return menu == DeferredCustom && nIndex >= 0 && nIndex < WEB_LINKS ? (void *)webLinks[nIndex].text : NULL;
}
void *ainet_GetMenuItemsImage(int menu, int nIndex) { (void)menu; (void)nIndex; return NULL; }
int ainet_ProcessMenuItem(void *hParentWnd, int nID) { (void)hParentWnd; (void)nID; return Error; }
void *ainet_GetProductDisplayVersion(const uint16_t *sVersion) { (void)sVersion; return NULL; }
void ainet_FreeString(void *sBuffer) { (void)sBuffer; }
void ainet_FreeWideString(void *sBuffer) { (void)sBuffer; }
