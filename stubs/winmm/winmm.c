/* Stand-in for winmm.dll, the Windows multimedia API, which this machine does not have: only the
 * MIDI output calls that src/MIDIOut.vb makes, built into libwinmm.so, which Mono loads for
 * "winmm.dll" through LD_LIBRARY_PATH. It plays no sound: every open, close, reset and message is
 * written as one line, "<device name>: <what>", to the file named by WINMM_LOG, or else to
 * standard output; a message's bytes come in hex in the order a MIDI cable carries them.
 * WINMM_DEVICES sets the number of devices (1 when unset). A handle is the device number plus 1.
 * Build: gcc -shared -fPIC -o stubs/winmm/libwinmm.so stubs/winmm/winmm.c */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define MAXDEVS 64
#define MMSYSERR_BADDEVICEID 2
#define MMSYSERR_INVALHANDLE 5
#define MIDIERR_UNPREPARED 64
#define MHDR_PREPARED 2

/* The 52-byte ANSI MIDIOUTCAPS of MIDIOut. */
typedef struct {
    short manu, prod;
    int version;
    char name[32];
    short technology, voices, notes, channels;
    int support;
} MIDIOUTCAPS;

/* MIDIOut's MIDIHDR: its string comes from Mono as UTF-8, nBufferLen counts characters. */
typedef struct {
    const unsigned char *data;
    int len, recorded, user, flags, next, reserved;
} MIDIHDR;

static unsigned long long opened; /* bit n set: device n is open */

static int devices(void) {
    const char *s = getenv("WINMM_DEVICES");
    int n = s ? atoi(s) : 1;
    return n < 0 ? 0 : n > MAXDEVS ? MAXDEVS : n;
}

static int is_open(intptr_t h) { return h >= 1 && h <= MAXDEVS && (opened >> (h - 1) & 1); }

static void log_line(intptr_t h, const char *what, const unsigned char *bytes, int n) {
    const char *path = getenv("WINMM_LOG");
    FILE *f = path ? fopen(path, "a") : stdout;
    if (!f) return;
    fprintf(f, "Stand-in MIDI Out %d: %s", (int)h, what);
    for (int i = 0; i < n; i++) fprintf(f, i ? " %02X" : "%02X", bytes[i]);
    fputc('\n', f);
    if (f == stdout) fflush(f); else fclose(f);
}

int midiOutGetNumDevs(void) { return devices(); }

int midiOutGetDevCapsA(int id, MIDIOUTCAPS *caps, int size) {
    if (id < 0 || id >= devices()) return MMSYSERR_BADDEVICEID;
    memset(caps, 0, sizeof *caps);
    snprintf(caps->name, sizeof caps->name, "Stand-in MIDI Out %d", id + 1);
    caps->technology = 1; /* a MIDI port */
    caps->channels = -1;  /* all 16 */
    return 0;
}

int midiOutOpen(intptr_t *h, int id, int callback, int instance, int flags) {
    if (id < 0 || id >= devices()) return MMSYSERR_BADDEVICEID;
    opened |= 1ULL << id;
    *h = id + 1;
    log_line(*h, "open", NULL, 0);
    return 0;
}

int midiOutClose(intptr_t h) {
    if (!is_open(h)) return MMSYSERR_INVALHANDLE;
    opened &= ~(1ULL << (h - 1));
    log_line(h, "close", NULL, 0);
    return 0;
}

int midiOutReset(intptr_t h) {
    if (!is_open(h)) return MMSYSERR_INVALHANDLE;
    log_line(h, "reset", NULL, 0);
    return 0;
}

int midiOutShortMsg(intptr_t h, int msg) {
    unsigned char b[3] = {msg & 0xFF, msg >> 8 & 0xFF, msg >> 16 & 0xFF};
    int n = b[0] >= 0xF8 || b[0] == 0xF6 ? 1 : (b[0] & 0xE0) == 0xC0 || b[0] == 0xF1 || b[0] == 0xF3 ? 2 : 3;
    if (!is_open(h)) return MMSYSERR_INVALHANDLE;
    log_line(h, "", b, n);
    return 0;
}

int midiOutPrepareHeader(intptr_t h, MIDIHDR *hdr, int size) {
    if (!is_open(h)) return MMSYSERR_INVALHANDLE;
    hdr->flags |= MHDR_PREPARED;
    return 0;
}

int midiOutUnprepareHeader(intptr_t h, MIDIHDR *hdr, int size) {
    if (!is_open(h)) return MMSYSERR_INVALHANDLE;
    hdr->flags &= ~MHDR_PREPARED;
    return 0;
}

/* Sends nBufferLen bytes, one a character, as Windows does with its ANSI string. */
int midiOutLongMsg(intptr_t h, MIDIHDR *hdr, int size) {
    if (!is_open(h)) return MMSYSERR_INVALHANDLE;
    if (!(hdr->flags & MHDR_PREPARED)) return MIDIERR_UNPREPARED;
    unsigned char *out = malloc(hdr->len + 1);
    const unsigned char *p = hdr->data;
    int n = 0;
    while (n < hdr->len && p && *p) {
        unsigned c = *p++;
        if (c >= 0xC0) {
            int more = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : 1;
            c &= 0x3F >> more;
            while (more-- && *p) c = c << 6 | (*p++ & 0x3F);
        }
        out[n++] = c < 256 ? c : '?';
    }
    log_line(h, "", out, n);
    free(out);
    return 0;
}
