/*
 * STAND-IN for the Windows kernel32 calls that FAT Reader makes (not the real kernel32).
 *
 * On Windows the program opens a FAT drive raw as "\\.\E:". Here such a name opens the image
 * file named by the environment variable FATREADER_DRIVE_E (any letter), read-write; an image
 * file without write permission stands for write-protected media and is opened read-only.
 * Anything else fails with error 2 (file not found). Reads, writes and pointer moves work on the
 * file itself; the volume lock is an exclusive lock on the file. Failures set errno to the Win32
 * error code, which Mono hands to Marshal.GetLastWin32Error().
 *
 * Build: gcc -shared -fPIC -o libkernel32.so kernel32.c
 */
#include <errno.h>
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/file.h>
#include <sys/stat.h>
#include <unistd.h>

#define INVALID_HANDLE ((intptr_t)-1)
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_ACCESS_DENIED 5
#define ERROR_INVALID_FUNCTION 1
#define ERROR_WRITE_PROTECT 19
#define ERROR_NEGATIVE_SEEK 131
#define ERROR_READ_FAULT 30

#define FSCTL_LOCK_VOLUME 0x90018
#define FSCTL_UNLOCK_VOLUME 0x9001C
#define FSCTL_ALLOW_EXTENDED_DASD_IO 0x90083
#define IOCTL_STORAGE_CHECK_VERIFY 0x2D4800

static int fail(int code)
{
    errno = code;
    return 0;
}

intptr_t CreateFile(const char *name, uint32_t access, uint32_t share, void *security,
                    uint32_t disposition, uint32_t flags, intptr_t template_file)
{
    char var[] = "FATREADER_DRIVE_?";
    const char *image;
    struct stat st;
    int fd;

    if (name == NULL || strlen(name) != 6 || strncmp(name, "\\\\.\\", 4) != 0 || name[5] != ':') {
        errno = ERROR_FILE_NOT_FOUND;
        return INVALID_HANDLE;
    }
    var[16] = name[4];
    image = getenv(var);
    if (image == NULL || stat(image, &st) != 0) {
        errno = ERROR_FILE_NOT_FOUND;
        return INVALID_HANDLE;
    }
    fd = open(image, (st.st_mode & 0222) ? O_RDWR : O_RDONLY);
    if (fd < 0) {
        errno = ERROR_ACCESS_DENIED;
        return INVALID_HANDLE;
    }
    errno = 0;
    return fd;
}

int ReadFile(intptr_t handle, uint8_t *buffer, uint32_t count, uint32_t *read_count, void *overlapped)
{
    ssize_t n = read((int)handle, buffer, count);
    if (n < 0)
        return fail(errno == EBADF ? ERROR_INVALID_HANDLE : ERROR_READ_FAULT);
    *read_count = (uint32_t)n;
    errno = 0;
    return 1;
}

int WriteFile(intptr_t handle, const uint8_t *buffer, uint32_t count, uint32_t *written, void *overlapped)
{
    ssize_t n;
    int mode = fcntl((int)handle, F_GETFL);
    if (mode < 0)
        return fail(ERROR_INVALID_HANDLE);
    if ((mode & O_ACCMODE) == O_RDONLY)
        return fail(ERROR_WRITE_PROTECT);
    n = write((int)handle, buffer, count);
    if (n < 0)
        return fail(ERROR_WRITE_PROTECT);
    *written = (uint32_t)n;
    errno = 0;
    return 1;
}

uint32_t SetFilePointer(intptr_t handle, uint32_t low, int32_t *high, uint32_t method)
{
    int64_t offset = (int64_t)low;
    off_t pos;
    if (high != NULL)
        offset |= (int64_t)(uint32_t)*high << 32;
    pos = lseek((int)handle, (off_t)offset, method == 0 ? SEEK_SET : method == 1 ? SEEK_CUR : SEEK_END);
    if (pos < 0) {
        errno = errno == EBADF ? ERROR_INVALID_HANDLE : ERROR_NEGATIVE_SEEK;
        return 0xFFFFFFFFu;
    }
    if (high != NULL)
        *high = (int32_t)((uint64_t)pos >> 32);
    errno = 0;
    return (uint32_t)pos;
}

int DeviceIoControl(intptr_t handle, uint32_t code, void *in, uint32_t in_size, void *out,
                    uint32_t out_size, uint32_t *returned, void *overlapped)
{
    if (fcntl((int)handle, F_GETFL) < 0)
        return fail(ERROR_INVALID_HANDLE);
    if (returned != NULL)
        *returned = 0;
    switch (code) {
    case FSCTL_LOCK_VOLUME:
        if (flock((int)handle, LOCK_EX | LOCK_NB) != 0)
            return fail(ERROR_ACCESS_DENIED);
        break;
    case FSCTL_UNLOCK_VOLUME:
        flock((int)handle, LOCK_UN);
        break;
    case FSCTL_ALLOW_EXTENDED_DASD_IO:
    case IOCTL_STORAGE_CHECK_VERIFY:
        break;
    default:
        return fail(ERROR_INVALID_FUNCTION);
    }
    errno = 0;
    return 1;
}

int CloseHandle(intptr_t handle)
{
    if (close((int)handle) != 0)
        return fail(ERROR_INVALID_HANDLE);
    errno = 0;
    return 1;
}

int FlushFileBuffers(intptr_t handle)
{
    if (fsync((int)handle) != 0)
        return fail(ERROR_INVALID_HANDLE);
    errno = 0;
    return 1;
}
