/* Stand-in for the Windows IMAGEHLP.DLL: MakeSureDirectoryPathExists, which ApConfig declares
   and ExportCursor2Excel calls before SaveAs. Mono loads this library for "IMAGEHLP.DLL"
   (see IxtaZa/IxtaZa.dll.config). It creates every folder of the path up to its last
   separator; backslashes count as separators. Returns 1 on success, 0 on failure. */
#include <errno.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

long MakeSureDirectoryPathExists(const char *dirPath)
{
    if (dirPath == NULL) return 0;
    size_t n = strlen(dirPath);
    char *path = malloc(n + 1);
    if (path == NULL) return 0;
    for (size_t i = 0; i <= n; i++) path[i] = dirPath[i] == '\\' ? '/' : dirPath[i];
    long ok = 1;
    for (size_t i = 1; i < n && ok; i++) {
        if (path[i] != '/') continue;
        path[i] = '\0';
        if (mkdir(path, 0777) != 0 && errno != EEXIST) ok = 0;
        path[i] = '/';
    }
    free(path);
    return ok;
}
