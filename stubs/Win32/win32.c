/*
 * Stand-in for the few Windows API functions that MinoLor declares (kernel32's
 * GetVolumeInformation, shlwapi's PathAppendA, shell32's SHGetKnownFolderPath), which
 * don't exist here. Built with gcc into libquararexwin32.so; MinoLor.dll.config maps the
 * Windows DLL names onto it. Strings arrive as UTF-8 (Mono's marshalling of these
 * declarations here); SHGetKnownFolderPath answers UTF-16 in malloc'ed memory, which
 * Marshal.FreeCoTaskMem frees.
 */
#include <ctype.h>
#include <errno.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/statvfs.h>

#define MAX_PATH_LEN 4096

static void copy_out(char *buffer, int size, const char *text)
{
    if (buffer && size > 0)
        snprintf(buffer, (size_t)size, "%s", text);
}

/* The mount that holds the path: its source and type, from /proc/mounts. */
static void find_mount(const char *path, char *source, char *type)
{
    FILE *mounts = fopen("/proc/mounts", "r");
    char dev[MAX_PATH_LEN], dir[MAX_PATH_LEN], fs[256];
    size_t best = 0;
    strcpy(source, "");
    strcpy(type, "");
    if (!mounts)
        return;
    while (fscanf(mounts, "%4095s %4095s %255s %*[^\n]", dev, dir, fs) == 3) {
        size_t len = strlen(dir);
        int inside = strncmp(path, dir, len) == 0 && (path[len] == '/' || path[len] == 0 || strcmp(dir, "/") == 0);
        if (inside && len >= best) {
            best = len;
            strcpy(source, dev);
            strcpy(type, fs);
        }
    }
    fclose(mounts);
}

/* Serial number, name length, flags and file system of the file system that holds the path;
   a drive root such as C:\ (no drive letters here) is the root file system. */
int GetVolumeInformation(const char *root, char *volumeName, int volumeNameSize, int32_t *serial,
                         int32_t *maxComponentLength, int32_t *flags, char *fileSystemName, int fileSystemNameSize)
{
    char path[MAX_PATH_LEN], source[MAX_PATH_LEN], type[256];
    struct statvfs info;
    size_t i;

    if (!root) {
        errno = EINVAL;
        return 0;
    }
    if (isalpha((unsigned char)root[0]) && root[1] == ':')
        strcpy(path, "/");
    else
        snprintf(path, sizeof path, "%s", root);
    for (i = 0; path[i]; i++)
        if (path[i] == '\\')
            path[i] = '/';
    if (statvfs(path, &info) != 0)
        return 0;
    find_mount(path, source, type);

    uint64_t fsid = (uint64_t)info.f_fsid;
    if (serial)
        *serial = (int32_t)(uint32_t)((fsid & 0xffffffffu) ^ (fsid >> 32));
    if (maxComponentLength)
        *maxComponentLength = (int32_t)info.f_namemax;
    if (flags)
        *flags = 0x3; /* case-sensitive search, case-preserved names */
    copy_out(volumeName, volumeNameSize, source);
    copy_out(fileSystemName, fileSystemNameSize, type);
    return 1;
}

int GetVolumeInformationA(const char *root, char *volumeName, int volumeNameSize, int32_t *serial,
                          int32_t *maxComponentLength, int32_t *flags, char *fileSystemName, int fileSystemNameSize)
{
    return GetVolumeInformation(root, volumeName, volumeNameSize, serial, maxComponentLength, flags,
                                fileSystemName, fileSystemNameSize);
}

/* Appends more to path with a backslash between them, in the caller's buffer. */
long PathAppendA(char *path, const char *more)
{
    size_t len;
    if (!path || !more)
        return 0;
    while (*more == '\\')
        more++;
    len = strlen(path);
    if (len > 0 && path[len - 1] != '\\' && *more)
        strcat(path, "\\");
    strcat(path, more);
    return 1;
}

/* FOLDERID_Downloads: the Downloads folder in the home folder, as UTF-16. */
int SHGetKnownFolderPath(const unsigned char *id, int flags, void *token, uint16_t **result)
{
    static const unsigned char downloads[16] = {0x90, 0xE2, 0x4D, 0x37, 0x3F, 0x12, 0x65, 0x45,
                                                0x91, 0x64, 0x39, 0xC4, 0x92, 0x5E, 0x46, 0x7B};
    char path[MAX_PATH_LEN];
    const char *home = getenv("HOME");
    size_t i, len;
    (void)flags;
    (void)token;

    if (!id || !result || memcmp(id, downloads, 16) != 0)
        return (int)0x80070057; /* E_INVALIDARG */
    snprintf(path, sizeof path, "%s/Downloads", home ? home : "");
    len = strlen(path);
    *result = malloc((len + 1) * sizeof(uint16_t));
    if (!*result)
        return (int)0x8007000E; /* E_OUTOFMEMORY */
    for (i = 0; i <= len; i++)
        (*result)[i] = (unsigned char)path[i];
    return 0;
}
