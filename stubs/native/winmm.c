/* Stand-in for Winmm.dll's sndPlaySound: there is no sound device here. It reports each call
   with its path and flags on stderr and answers as Windows would, true when the file exists
   (backslashes taken as path separators, as Windows takes them). */
#include <stdio.h>
#include <string.h>
#include <unistd.h>

int sndPlaySound(const char *path, unsigned int flags)
{
    char file[4096];
    snprintf(file, sizeof file, "%s", path ? path : "");
    for (char *c = file; *c; c++)
        if (*c == '\\') *c = '/';
    fprintf(stderr, "sndPlaySound %s %u\n", path ? path : "", flags);
    return access(file, R_OK) == 0;
}
