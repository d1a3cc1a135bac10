/* Stand-in for Windows' WINMM.DLL, for NNMonitor under Mono: this machine has no sound device, so
   sndPlaySoundA plays nothing and records the file it was asked to play, one line a call, in the
   file that WINMM_LOG names (standard error when it is not set). */
#include <stdio.h>
#include <stdlib.h>

int sndPlaySoundA(const char *name, unsigned int flags)
{
    const char *log = getenv("WINMM_LOG");
    FILE *f = log ? fopen(log, "a") : stderr;
    if (!f)
        return 0;
    fprintf(f, "%s\n", name ? name : "");
    if (f != stderr)
        fclose(f);
    return 1;
}
