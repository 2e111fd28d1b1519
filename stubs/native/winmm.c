/* Stand-in for the Windows winmm calls the project makes ("winmm.dll").
 * mciSendStringA: the "waveaudio" recording commands of PocketRecorder's MciRecorder. The
 *   microphone is a stand-in: samples come from the WAV file named by WINMM_MIC_WAV (converted
 *   to the set rate, bits and channels), silence when it is unset or runs out. "save" writes a
 *   PCM WAV of the set format and of the time that passed between "record" and "stop".
 * midiOutOpen / midiOutShortMsg / midiOutClose: each short message is written, with the
 *   milliseconds since the device was opened, to the file named by WINMM_MIDI_LOG. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>
#include <time.h>

static double now_ms(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec * 1000.0 + t.tv_nsec / 1e6;
}

/* ---- recording ---- */
static int rec_open, rec_channels = 1, rec_rate = 11025, rec_bits = 8;
static double rec_start, rec_ms;

static const char *find_word(const char *cmd, const char *word)
{
    const char *p = strstr(cmd, word);
    return p ? p + strlen(word) : NULL;
}

static int word_value(const char *cmd, const char *word, int def)
{
    const char *p = find_word(cmd, word);
    return p ? atoi(p) : def;
}

/* The input WAV's samples as doubles in -1..1, one frame per entry (channels averaged). */
static double *read_mic(int *frames, int *rate)
{
    const char *name = getenv("WINMM_MIC_WAV");
    FILE *f;
    unsigned char hdr[8], fmt[16];
    int channels = 1, bits = 16, i;
    uint32_t size;
    double *out = NULL;
    *frames = 0;
    if (!name || !*name || !(f = fopen(name, "rb"))) return NULL;
    fseek(f, 12, SEEK_SET);
    while (fread(hdr, 1, 8, f) == 8) {
        size = hdr[4] | hdr[5] << 8 | hdr[6] << 16 | (uint32_t)hdr[7] << 24;
        if (!memcmp(hdr, "fmt ", 4) && fread(fmt, 1, 16, f) == 16) {
            channels = fmt[2] | fmt[3] << 8;
            *rate = fmt[4] | fmt[5] << 8 | fmt[6] << 16 | fmt[7] << 24;
            bits = fmt[14] | fmt[15] << 8;
            fseek(f, size - 16, SEEK_CUR);
        } else if (!memcmp(hdr, "data", 4)) {
            int bytes = bits / 8, n = size / (bytes * channels), c;
            out = calloc(n ? n : 1, sizeof *out);
            for (i = 0; i < n; i++) {
                double sum = 0;
                for (c = 0; c < channels; c++) {
                    unsigned char b[2] = {0, 0};
                    if (fread(b, 1, bytes, f) != (size_t)bytes) break;
                    sum += bytes == 1 ? (b[0] - 128) / 128.0 : (int16_t)(b[0] | b[1] << 8) / 32768.0;
                }
                out[i] = sum / channels;
            }
            *frames = n;
            break;
        } else fseek(f, size, SEEK_CUR);
    }
    fclose(f);
    return out;
}

static void put32(FILE *f, uint32_t v) { fputc(v, f); fputc(v >> 8, f); fputc(v >> 16, f); fputc(v >> 24, f); }
static void put16(FILE *f, int v) { fputc(v & 255, f); fputc((v >> 8) & 255, f); }

static int save_wav(const char *path_in)
{
    char *path = strdup(path_in), *c;
    int mic_frames = 0, mic_rate = rec_rate, bytes = rec_bits / 8, ch;
    long frames = (long)(rec_ms * rec_rate / 1000.0), i;
    double *mic = read_mic(&mic_frames, &mic_rate);
    FILE *f;
    for (c = path; *c; c++) if (*c == '\\') *c = '/';
    f = fopen(path, "wb");
    free(path);
    if (!f) { free(mic); return 275; /* MCIERR_FILE_NOT_FOUND */ }
    fwrite("RIFF", 1, 4, f); put32(f, 36 + frames * bytes * rec_channels);
    fwrite("WAVEfmt ", 1, 8, f); put32(f, 16); put16(f, 1); put16(f, rec_channels);
    put32(f, rec_rate); put32(f, rec_rate * bytes * rec_channels); put16(f, bytes * rec_channels); put16(f, rec_bits);
    fwrite("data", 1, 4, f); put32(f, frames * bytes * rec_channels);
    for (i = 0; i < frames; i++) {
        long src = (long)((double)i * mic_rate / rec_rate);
        double v = src < mic_frames ? mic[src] : 0;
        for (ch = 0; ch < rec_channels; ch++) {
            if (bytes == 1) fputc((int)(128 + v * 127), f);
            else put16(f, (int)(v * 32767));
        }
    }
    fclose(f);
    free(mic);
    return 0;
}

int mciSendStringA(const char *cmd, char *ret, unsigned int ret_len, int callback)
{
    const char *p;
    if (ret && ret_len) ret[0] = 0;
    if (!strncmp(cmd, "open new type waveaudio", 23)) { rec_open = 1; rec_ms = 0; return 0; }
    if (!rec_open) return 263; /* MCIERR_INVALID_DEVICE_NAME */
    if (!strncmp(cmd, "set ", 4)) {
        rec_channels = word_value(cmd, "channels ", rec_channels);
        rec_rate = word_value(cmd, "samplespersec ", rec_rate);
        rec_bits = word_value(cmd, "bitspersample ", rec_bits);
        return 0;
    }
    if (!strncmp(cmd, "record ", 7)) { rec_start = now_ms(); return 0; }
    if (!strncmp(cmd, "stop ", 5)) { if (rec_start) rec_ms += now_ms() - rec_start; rec_start = 0; return 0; }
    if (!strncmp(cmd, "save ", 5) && (p = strchr(cmd, '"')) != NULL) {
        char path[4096];
        snprintf(path, sizeof path, "%s", p + 1);
        if (strchr(path, '"')) *strchr(path, '"') = 0;
        return save_wav(path);
    }
    if (!strncmp(cmd, "close ", 6)) { rec_open = 0; rec_start = 0; return 0; }
    return 274; /* MCIERR_UNRECOGNIZED_COMMAND */
}

/* ---- MIDI out ---- */
#define MAX_MIDI 64
static double midi_opened[MAX_MIDI];

int midiOutOpen(int *handle, int device, int callback, int instance, int flags)
{
    int h;
    for (h = 1; h < MAX_MIDI && midi_opened[h]; h++) ;
    if (h == MAX_MIDI) return 4; /* MMSYSERR_ALLOCATED */
    midi_opened[h] = now_ms();
    *handle = h;
    return 0;
}

int midiOutShortMsg(int handle, int msg)
{
    const char *name = getenv("WINMM_MIDI_LOG");
    FILE *f;
    if (handle <= 0 || handle >= MAX_MIDI || !midi_opened[handle]) return 5; /* MMSYSERR_INVALHANDLE */
    if (name && *name && (f = fopen(name, "a")) != NULL) {
        fprintf(f, "%.0f %06X\n", now_ms() - midi_opened[handle], msg & 0xFFFFFF);
        fclose(f);
    }
    return 0;
}

int midiOutClose(int handle)
{
    if (handle <= 0 || handle >= MAX_MIDI || !midi_opened[handle]) return 25;
    midi_opened[handle] = 0;
    return 0;
}
