/*
 * Stand-in for the user32.dll entry points that the program reaches on its start, built as
 * libUser32.so (Mono finds it for "User32.dll"). RegisterWindowMessage hands out the message
 * numbers of named window messages: the same name (compared without regard to case, like
 * Windows) gets the same number, in the range 0xC000..0xFFFF that Windows uses for them; 0 when
 * the name is empty or the range is used up. The names live as long as the process.
 */
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define FIRSTMESSAGE 0xC000
#define LASTMESSAGE 0xFFFF

static char *names[LASTMESSAGE - FIRSTMESSAGE + 1];
static int count;

int RegisterWindowMessage(const char *lpString)
{
    int i;
    if (lpString == NULL || *lpString == '\0')
        return 0;
    for (i = 0; i < count; i++)
        if (strcasecmp(names[i], lpString) == 0)
            return FIRSTMESSAGE + i;
    if (count > LASTMESSAGE - FIRSTMESSAGE)
        return 0;
    names[count] = strdup(lpString);
    if (names[count] == NULL)
        return 0;
    return FIRSTMESSAGE + count++;
}

int RegisterWindowMessageA(const char *lpString)
{
    return RegisterWindowMessage(lpString);
}

/*
 * GetDC, ReleaseDC: this machine has no Windows display device contexts, so a window has no DC
 * (NULL, as Windows answers when it cannot give one) and there is none to release (0).
 */
void *GetDC(void *hWnd)
{
    (void)hWnd;
    return NULL;
}

int ReleaseDC(void *hWnd, void *hDC)
{
    (void)hWnd;
    (void)hDC;
    return 0;
}
