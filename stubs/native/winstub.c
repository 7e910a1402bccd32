/*
 * Stand-in for the Windows DLLs that EQW_CRX calls through P/Invoke, as one native library
 * (libwinstub.so). The program's EQWCRX.exe.config maps each DLL name to it with <dllmap>:
 *   shell32.dll  ShellExecuteA: hands the file or URL to xdg-open (found on PATH) and returns 42;
 *                a local file that does not exist returns 2 (file not found, <= 31).
 *                FindExecutable: gives back the path of xdg-open as the viewer (42), 31 without it.
 *   user32       GetDesktopWindow: there is no desktop window handle here, 0.
 *   AECHSP32.DLL HaspLogIn / HaspLogOut (network key): no key, always refused (-1).
 *   sx32w.dll    every RNBOspro* call of SuperProNativeApi.vb (USB key): no key found
 *                (3, SP_UNIT_NOT_FOUND); output arguments are left as they are.
 * The shell32, AECHSP32 and sx32w calls write one line to stderr saying what they were handed.
 * xdg-open is looked up on PATH, so a test can put its own recording xdg-open first on PATH.
 * Note: VB Declare passes a String as VBByRefStr; Mono's copy-back of that fails for Nothing and
 * for non-ASCII text, so the String parameters need <MarshalAs(UnmanagedType.LPStr)>.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>
#include <ctype.h>
#include <limits.h>
#include <unistd.h>
#include <sys/wait.h>

/* ---- shell32 ---- */

static int is_url(const char *s)
{
    const char *p = s;
    if (!isalpha((unsigned char)*p)) return 0;
    while (isalnum((unsigned char)*p) || *p == '+' || *p == '-' || *p == '.') p++;
    return *p == ':' && p - s > 1;          /* "C:" is a drive, not a scheme */
}

/* Starts xdg-open on target without waiting for it (the grandchild is left to init). */
static void open_detached(const char *target)
{
    pid_t pid = fork();
    if (pid == 0) {
        if (fork() == 0) {
            execlp("xdg-open", "xdg-open", target, (char *)NULL);
            _exit(127);
        }
        _exit(0);
    }
    if (pid > 0) waitpid(pid, NULL, 0);
}

int ShellExecuteA(int hwnd, const char *op, const char *file, const char *params, const char *dir, int show)
{
    char path[PATH_MAX], full[PATH_MAX];
    fprintf(stderr, "[winstub] ShellExecuteA(%s, %s)\n", op ? op : "", file ? file : "");
    if (!file || !*file) return 2;
    if (is_url(file)) {
        open_detached(file);
        return 42;
    }
    snprintf(path, sizeof path, "%s", file);
    for (char *c = path; *c; c++) if (*c == '\\') *c = '/';     /* the program joins paths with \ */
    if (!realpath(path, full)) return 2;                        /* SE_ERR_FNF */
    open_detached(full);
    return 42;
}

int FindExecutable(const char *file, const char *dir, char *result)
{
    const char *path = getenv("PATH");
    char cand[255];                                         /* the caller's buffer holds 255 */
    fprintf(stderr, "[winstub] FindExecutable(%s)\n", file ? file : "");
    result[0] = '\0';
    while (path && *path) {
        size_t n = strcspn(path, ":");
        snprintf(cand, sizeof cand, "%.*s/xdg-open", (int)n, path);
        if (n && access(cand, X_OK) == 0) {
            strcpy(result, cand);
            return 42;
        }
        path += n + (path[n] == ':');
    }
    return 31;                                              /* SE_ERR_NOASSOC */
}

/* ---- user32 ---- */

int GetDesktopWindow(void) { return 0; }

/* ---- AECHSP32.DLL (network key) ---- */

int HaspLogIn(int seed, int prog, int p1, int p2, int r1, int r2, int r3, int r4)
{
    fprintf(stderr, "[winstub] HaspLogIn: no key\n");
    return -1;
}

int HaspLogOut(int seed, int prog, int p1, int p2, int r1, int r2, int r3, int r4, int mode)
{
    fprintf(stderr, "[winstub] HaspLogOut: no key\n");
    return -1;
}

/* ---- sx32w.dll (SuperPro USB key) ---- */

#define SP_UNIT_NOT_FOUND 3
#define NO_KEY(name, ...) \
    short name(__VA_ARGS__) { fprintf(stderr, "[winstub] " #name ": no key\n"); return SP_UNIT_NOT_FOUND; }

NO_KEY(RNBOsproFormatPacket, void *packet, int *size)
NO_KEY(RNBOsproInitialize, void *packet)
NO_KEY(RNBOsproGetFullStatus, void *packet)
NO_KEY(RNBOsproGetVersion, void *packet, uint8_t *maj, uint8_t *min, uint8_t *rev, uint8_t *os)
NO_KEY(RNBOsproGetKeyType, void *packet, int *family, int *form, int *memsize)
NO_KEY(RNBOsproFindFirstUnit, void *packet, int developerID)
NO_KEY(RNBOsproFindNextUnit, void *packet)
NO_KEY(RNBOsproRead, void *packet, int address, int *data)
NO_KEY(RNBOsproExtendedRead, void *packet, int address, int *data, uint8_t *access)
NO_KEY(RNBOsproWrite, void *packet, int wpass, short address, int data, uint8_t access)
NO_KEY(RNBOsproOverwrite, void *packet, int wpass, int opass1, int opass2, short address, int datum, uint8_t access)
NO_KEY(RNBOsproDecrement, void *packet, int wpass, int address)
NO_KEY(RNBOsproActivate, void *packet, int wpass, int apass1, int apass2, short address)
NO_KEY(RNBOsproQuery, void *packet, short address, void *query, void *response, int64_t *response32, short length)
NO_KEY(RNBOsproGetHardLimit, void *packet, int *limit)
NO_KEY(RNBOsproGetContactServer, void *packet, void *name, int size)
NO_KEY(RNBOsproSetContactServer, void *packet, char *name)
NO_KEY(RNBOsproGetSubLicense, void *packet, short cell)
NO_KEY(RNBOsproSetProtocol, void *packet, short flag)
NO_KEY(RNBOsproSetHeartBeat, void *packet, int heartbeat)
NO_KEY(RNBOsproReleaseLicense, void *packet, short cell, int *num)
NO_KEY(RNBOsproEnumServer, int flag, int developerID, void *buffer, short *num)
NO_KEY(RNBOsproSetSharedLicense, void *packet, short mainLic, short subLic)
NO_KEY(RNBOsproGetKeyInfo, void *packet, int developerID, short index, void *buffer)

int RNBOsproCleanup(void) { return 0; }
