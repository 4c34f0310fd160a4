/* Stand-in for Windows' shlwapi.dll: PathRelativePathToA for valtaNo's DivFunctions.GetRelativePath.
 * Windows-style paths ("\" or "/"), compared without regard to case. A "from" that is a file counts
 * from its folder; a result inside the "from" folder starts with ".\", and a folder as "to" ends
 * with "\". Paths with no common root give FALSE. */
#include <string.h>
#include <strings.h>

#define FILE_ATTRIBUTE_DIRECTORY 0x10
#define MAX_PATH 260

static int split(const char *path, char parts[][MAX_PATH], int max) {
    int n = 0, len = 0;
    for (const char *p = path;; p++) {
        if (*p == '\\' || *p == '/' || *p == 0) {
            if (len > 0 && n < max) { parts[n][len] = 0; n++; }
            len = 0;
            if (*p == 0) break;
        } else if (n < max && len < MAX_PATH - 1) parts[n][len++] = *p;
    }
    return n;
}

int PathRelativePathToA(char *out, const char *from, unsigned attrFrom, const char *to, unsigned attrTo) {
    static char f[64][MAX_PATH], t[64][MAX_PATH];
    int nf = split(from, f, 64), nt = split(to, t, 64), common = 0;
    if (!(attrFrom & FILE_ATTRIBUTE_DIRECTORY) && nf > 0) nf--;
    while (common < nf && common < nt && strcasecmp(f[common], t[common]) == 0) common++;
    if (common == 0) return 0;
    char result[MAX_PATH] = "";
    if (common == nf) strcat(result, ".\\");
    for (int i = common; i < nf; i++) strcat(result, "..\\");
    for (int i = common; i < nt; i++) {
        if (strlen(result) + strlen(t[i]) + 2 >= MAX_PATH) return 0;
        strcat(result, t[i]);
        if (i < nt - 1 || (attrTo & FILE_ATTRIBUTE_DIRECTORY)) strcat(result, "\\");
    }
    strcpy(out, result);
    return 1;
}
