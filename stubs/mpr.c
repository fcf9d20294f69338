/* Stand-in for the Windows DLL mpr.dll, with the NAS behind it (Mono loads mpr.dll as libmpr.so).
 * The NAS is the folder named by the environment variable NAS_ROOT, one sub-folder per share;
 * mapping a drive makes a symbolic link named after the drive (e.g. "T:") in the current folder.
 * The accounts that may map a share are listed in its file ".users" (passwords are not checked).
 * Built with: gcc -shared -fPIC -o stubs/libmpr.so stubs/mpr.c */
#include <limits.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>

#define ERROR_ACCESS_DENIED 5
#define ERROR_BAD_NETPATH 53
#define ERROR_BAD_NET_NAME 67
#define ERROR_ALREADY_ASSIGNED 85
#define ERROR_NOT_CONNECTED 2250

/* Layout of NETRESOURCE as Form1.vb declares it. */
typedef struct {
    int dwScope, dwType, dwDisplayType, dwUsage;
    char *lpLocalName, *lpRemoteName, *lpComment, *lpProvider;
} NETRESOURCEA;

static int allowed(const char *share, const char *username)
{
    char path[PATH_MAX], name[256];
    int found = 0;
    FILE *users;

    snprintf(path, sizeof path, "%s/.users", share);
    if ((users = fopen(path, "r")) == NULL)
        return 0;
    while (!found && fscanf(users, "%255s", name) == 1)
        found = username != NULL && strcmp(name, username) == 0;
    fclose(users);
    return found;
}

int WNetAddConnection2A(NETRESOURCEA *nr, const char *password, const char *username, int flags)
{
    const char *root = getenv("NAS_ROOT");
    const char *share = strrchr(nr->lpRemoteName, '\\');
    char path[PATH_MAX], target[PATH_MAX];
    struct stat st;

    if (root == NULL || *root == '\0')
        return ERROR_BAD_NETPATH;
    share = share ? share + 1 : nr->lpRemoteName;
    snprintf(path, sizeof path, "%s/%s", root, share);
    if (stat(path, &st) != 0 || !S_ISDIR(st.st_mode) || realpath(path, target) == NULL)
        return ERROR_BAD_NET_NAME;
    if (!allowed(target, username))
        return ERROR_ACCESS_DENIED;
    if (lstat(nr->lpLocalName, &st) == 0)
        return ERROR_ALREADY_ASSIGNED;
    if (symlink(target, nr->lpLocalName) != 0)
        return ERROR_BAD_NETPATH;
    return 0;
}

int WNetCancelConnection2A(const char *name, int flags, int force)
{
    struct stat st;

    if (lstat(name, &st) != 0 || !S_ISLNK(st.st_mode) || unlink(name) != 0)
        return ERROR_NOT_CONNECTED;
    return 0;
}
