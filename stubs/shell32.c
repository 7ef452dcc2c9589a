/* Stand-in for SHELL32.DLL and OLE32.DLL where Windows is absent: the folder dialog is asked on the terminal. */
#include <errno.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>

/* TypeBrowseInfo in the shell's layout: handles and item id lists are pointers. */
struct BrowseInfo { void *owner, *root; char *displayName, *description; int flags; void *lpfn; char *lParam; int image; };

/* The item id list handed out is the chosen full path, allocated here and freed by CoTaskMemFree. */
char *SHBrowseForFolderA(struct BrowseInfo *info)
{
    char line[4096];
    struct stat st;
    int n, there;
    if (info->description) fprintf(stderr, "%s\n", info->description);
    for (;;) {
        fputs("Path (empty to cancel): ", stderr);
        for (n = 0; n < (int)sizeof line - 1 && read(0, line + n, 1) == 1 && line[n] != '\n'; n++);
        line[n] = 0;
        if (n == 0) return 0;
        there = stat(line, &st) == 0;
        if (there && !S_ISDIR(st.st_mode) && !(info->flags & 0x4000))
            fprintf(stderr, "Not a folder: %s\n", line);
        else if (!there && !(info->flags & 0x40))
            fprintf(stderr, "No such folder, and New Folder is off: %s\n", line);
        else if (!there && mkdir(line, 0777) != 0)
            fprintf(stderr, "Cannot make %s: %s\n", line, strerror(errno));
        else break;
    }
    return realpath(line, NULL);
}

int SHGetPathFromIDListA(char *id, char *path)
{
    if (!id) return 0;
    strcpy(path, id);
    return 1;
}

void CoTaskMemFree(void *id)
{
    free(id);
}
