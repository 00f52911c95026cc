/* Stand-in for the Windows MIDI output device (winmm.dll), which does not exist on Linux.
 * Built as libwinmm.so, Mono loads it for "winmm.dll". It makes no sound: each message that
 * midiOutShortMsg is given becomes one line "<ms since the device was opened> <message as
 * 6 upper-case hex digits>" in the file named by WINMM_LOG, or on standard error when that is
 * unset; midiOutClose writes "<ms> CLOSE" there. Only the four functions that Squid.MML declares
 * are here. */
#include <stdio.h>
#include <stdlib.h>
#include <time.h>

static struct timespec opened;

int midiOutGetNumDevs(void)
{
    return 1;
}

int midiOutOpen(int *hMidiOut, int uDeviceID, int dwCallback, int dwInstance, int dwFlags)
{
    clock_gettime(CLOCK_MONOTONIC, &opened);
    *hMidiOut = 1;
    return 0;
}

/* Appends "<ms since the device was opened> <text>" to the log. */
static int Log(const char *text)
{
    struct timespec now;
    const char *name = getenv("WINMM_LOG");
    FILE *out = name ? fopen(name, "a") : stderr;

    if (out == NULL)
        return 1;
    clock_gettime(CLOCK_MONOTONIC, &now);
    fprintf(out, "%ld %s\n", (long)((now.tv_sec - opened.tv_sec) * 1000 + (now.tv_nsec - opened.tv_nsec) / 1000000), text);
    if (out != stderr)
        fclose(out);
    return 0;
}

int midiOutShortMsg(int hMidiOut, int dwMsg)
{
    char text[16];

    sprintf(text, "%06X", dwMsg);
    return Log(text);
}

int midiOutClose(int hMidiOut)
{
    return Log("CLOSE");
}
