/* shell32 の代わり（libshell32.so）: FindExecutable（F_GetProgName → F_OpenFile）。
 * ファイルを開くプログラムとして、このライブラリと同じフォルダの opener.sh（デスクトップの xdg-open に渡す）を返す。 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <libgen.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define SE_ERR_FNF 2
#define SE_ERR_NOASSOC 31

/* lpResult は MAX_PATH 以上のバッファ（VB 側は StringBuilder(255)） */
int FindExecutable(const char *file, const char *dir, char *result)
{
    Dl_info info;
    char path[4096], self[4096], *c;

    result[0] = '\0';
    if (!file) return SE_ERR_FNF;
    if (dir && *dir && file[0] != '/' && file[0] != '\\')
        snprintf(path, sizeof path, "%s/%s", dir, file);
    else
        snprintf(path, sizeof path, "%s", file);
    for (c = path; *c; c++)
        if (*c == '\\') *c = '/';
    if (access(path, F_OK) != 0) return SE_ERR_FNF;

    if (!dladdr((void *)FindExecutable, &info) || !realpath(info.dli_fname, self)) return SE_ERR_NOASSOC;
    snprintf(path, sizeof path, "%s/opener.sh", dirname(self));
    if (access(path, X_OK) != 0 || strlen(path) >= 255) return SE_ERR_NOASSOC;
    strcpy(result, path);
    return 33;
}
