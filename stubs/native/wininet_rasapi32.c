/*
 * Stand-in for wininet.dll (InternetDial, InternetHangUp) and rasapi32.dll
 * (RasEnumEntriesA): dial-up networking.
 *
 * MailMgr is a Windows program and dials its connection through these DLLs
 * (Telsano/Dialup/AwDialupLE.vb).  There is no Windows and no modem here (it
 * runs under Mono on Linux), so this file keeps a phonebook and connections
 * of its own; MailMgr.exe.config maps "wininet.dll" and "rasapi32.dll" to
 * libmailmgrwin.so.
 *
 * The phonebook is a plain text file, one entry name per line (blanks around
 * a name and empty lines are ignored, names are compared case-insensitively
 * as RAS does).  Its path is the environment variable MAILMGR_PHONEBOOK, else
 * "phonebook.txt" in the folder of this library (beside MailMgr.exe); a
 * missing file is an empty phonebook.  RasEnumEntriesA reads the file given
 * as lpszPhonebook instead when it is not NULL.
 *
 * Dialing a listed entry connects at once and gives a non-zero connection
 * handle (dialing an entry that is already connected gives its handle again);
 * an unknown entry fails with ERROR_CANNOT_FIND_PHONEBOOK_ENTRY.  Hanging up
 * closes the connection; a handle that is not connected fails with
 * ERROR_INVALID_HANDLE.  Connections live as long as the process.
 *
 * The connection handle is a DWORD_PTR on 64-bit Windows, but the program
 * declares it Int32 (ByRef Integer / ByVal Integer), so only 32 bits are
 * written and read here.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <limits.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef uint32_t DWORD;

#define ERROR_SUCCESS                     0
#define ERROR_INVALID_HANDLE              6
#define ERROR_NOT_ENOUGH_MEMORY           8
#define ERROR_INVALID_PARAMETER           87
#define ERROR_BUFFER_TOO_SMALL            603
#define ERROR_CANNOT_FIND_PHONEBOOK_ENTRY 623
#define ERROR_INVALID_SIZE                632

#define RAS_MaxEntryName 256

typedef struct {
    DWORD dwSize;
    char szEntryName[RAS_MaxEntryName + 1];
} RASENTRYNAMEA; /* 264 bytes, the layout the caller uses */

static pthread_mutex_t dial_lock = PTHREAD_MUTEX_INITIALIZER;

/* ---------------------------------------------------------------- phonebook */

struct phonebook {
    char **names;
    size_t count;
};

static void phonebook_free(struct phonebook *pb)
{
    size_t i;
    for (i = 0; i < pb->count; i++)
        free(pb->names[i]);
    free(pb->names);
    pb->names = NULL;
    pb->count = 0;
}

/* The default phonebook: $MAILMGR_PHONEBOOK, else phonebook.txt beside us. */
static void default_phonebook_path(char *out, size_t size)
{
    const char *env = getenv("MAILMGR_PHONEBOOK");
    Dl_info info;
    const char *slash;
    if (env && *env) {
        snprintf(out, size, "%s", env);
        return;
    }
    if (dladdr((void *)default_phonebook_path, &info) && info.dli_fname &&
        (slash = strrchr(info.dli_fname, '/')) != NULL)
        snprintf(out, size, "%.*s/phonebook.txt", (int)(slash - info.dli_fname), info.dli_fname);
    else
        snprintf(out, size, "phonebook.txt");
}

/* Reads the phonebook; returns 0 or an error code.  A missing file is empty. */
static DWORD phonebook_read(const char *given, struct phonebook *pb)
{
    char path[PATH_MAX];
    char line[4096];
    FILE *f;
    char *p;

    pb->names = NULL;
    pb->count = 0;
    if (given)
        snprintf(path, sizeof path, "%s", given);
    else
        default_phonebook_path(path, sizeof path);
    for (p = path; *p; p++)
        if (*p == '\\')
            *p = '/';
    f = fopen(path, "r");
    if (!f)
        return ERROR_SUCCESS;
    while (fgets(line, sizeof line, f)) {
        char *b = line, *e = line + strlen(line), **grown;
        while (*b == ' ' || *b == '\t')
            b++;
        while (e > b && (e[-1] == '\n' || e[-1] == '\r' || e[-1] == ' ' || e[-1] == '\t'))
            e--;
        *e = '\0';
        if (b == e || e - b > RAS_MaxEntryName)
            continue; /* empty line, or longer than any RAS entry name */
        grown = realloc(pb->names, (pb->count + 1) * sizeof *pb->names);
        if (!grown || !(grown[pb->count] = strdup(b))) {
            if (grown)
                pb->names = grown;
            fclose(f);
            phonebook_free(pb);
            return ERROR_NOT_ENOUGH_MEMORY;
        }
        pb->names = grown;
        pb->count++;
    }
    fclose(f);
    return ERROR_SUCCESS;
}

DWORD RasEnumEntriesA(const char *reserved, const char *lpszPhonebook, RASENTRYNAMEA *lprasentryname,
                      DWORD *lpcb, DWORD *lpcEntries)
{
    struct phonebook pb;
    DWORD rc, need, i;

    if (reserved || !lpcb || !lpcEntries)
        return ERROR_INVALID_PARAMETER;
    if (lprasentryname && lprasentryname->dwSize != sizeof(RASENTRYNAMEA))
        return ERROR_INVALID_SIZE;
    rc = phonebook_read(lpszPhonebook, &pb);
    if (rc != ERROR_SUCCESS)
        return rc;
    need = (DWORD)(pb.count * sizeof(RASENTRYNAMEA));
    *lpcEntries = (DWORD)pb.count;
    if (need > 0 && (!lprasentryname || *lpcb < need)) {
        *lpcb = need;
        phonebook_free(&pb);
        return ERROR_BUFFER_TOO_SMALL;
    }
    *lpcb = need;
    for (i = 0; i < pb.count; i++) {
        memset(&lprasentryname[i], 0, sizeof(RASENTRYNAMEA));
        lprasentryname[i].dwSize = sizeof(RASENTRYNAMEA);
        strcpy(lprasentryname[i].szEntryName, pb.names[i]);
    }
    phonebook_free(&pb);
    return ERROR_SUCCESS;
}

/* -------------------------------------------------------------- connections */

#define MAX_CONNECTIONS 16
static struct {
    DWORD handle; /* 0: free slot */
    char entry[RAS_MaxEntryName + 1];
} connections[MAX_CONNECTIONS];
static DWORD last_handle;

DWORD InternetDial(void *hwndParent, const char *lpszConnectoid, DWORD dwFlags, DWORD *lpdwConnection,
                   DWORD dwReserved)
{
    struct phonebook pb;
    const char *entry = NULL;
    DWORD rc;
    size_t i;
    int slot = -1;

    (void)hwndParent; /* no dialog: every dial is unattended */
    (void)dwFlags;
    (void)dwReserved;
    if (!lpdwConnection)
        return ERROR_INVALID_PARAMETER;
    *lpdwConnection = 0;
    if (!lpszConnectoid || !*lpszConnectoid)
        return ERROR_CANNOT_FIND_PHONEBOOK_ENTRY; /* no default connection here */

    pthread_mutex_lock(&dial_lock);
    rc = phonebook_read(NULL, &pb);
    if (rc != ERROR_SUCCESS)
        goto done;
    for (i = 0; i < pb.count && !entry; i++)
        if (strcasecmp(pb.names[i], lpszConnectoid) == 0)
            entry = pb.names[i];
    if (!entry) {
        rc = ERROR_CANNOT_FIND_PHONEBOOK_ENTRY;
        goto done;
    }
    for (i = 0; i < MAX_CONNECTIONS; i++) {
        if (connections[i].handle && strcasecmp(connections[i].entry, entry) == 0) {
            *lpdwConnection = connections[i].handle; /* already connected */
            rc = ERROR_SUCCESS;
            goto done;
        }
        if (!connections[i].handle && slot < 0)
            slot = (int)i;
    }
    if (slot < 0) {
        rc = ERROR_NOT_ENOUGH_MEMORY;
        goto done;
    }
    do
        last_handle = (last_handle + 1) & 0x7FFFFFFF; /* positive, non-zero Int32 */
    while (last_handle == 0);
    connections[slot].handle = last_handle;
    snprintf(connections[slot].entry, sizeof connections[slot].entry, "%s", entry);
    *lpdwConnection = last_handle;
    rc = ERROR_SUCCESS;
done:
    pthread_mutex_unlock(&dial_lock);
    phonebook_free(&pb);
    return rc;
}

DWORD InternetHangUp(DWORD dwConnection, DWORD dwReserved)
{
    DWORD rc = ERROR_INVALID_HANDLE;
    int i;
    (void)dwReserved;
    if (dwConnection == 0)
        return ERROR_INVALID_HANDLE;
    pthread_mutex_lock(&dial_lock);
    for (i = 0; i < MAX_CONNECTIONS; i++) {
        if (connections[i].handle == dwConnection) {
            connections[i].handle = 0;
            connections[i].entry[0] = '\0';
            rc = ERROR_SUCCESS;
            break;
        }
    }
    pthread_mutex_unlock(&dial_lock);
    return rc;
}
