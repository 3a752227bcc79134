/* Stand-in for winmm.dll, which Form1 declares for its key and call sounds. There is no sound
   device here: sndPlaySoundA reports whether the sound file is there (TRUE) or not (FALSE).
   Mono's dllmap in EvroVik.exe.config points winmm.dll at this library. */
#include <string.h>
#include <unistd.h>

int sndPlaySoundA(const char *name, unsigned int flags)
{
    char path[4096];
    char *p;
    (void)flags;
    if (name == NULL || strlen(name) >= sizeof path)
        return 0;
    strcpy(path, name);
    for (p = path; *p; p++)
        if (*p == '\\')
            *p = '/';
    return access(path, R_OK) == 0;
}
