/*
 * Stand-in for Windows' winmm.dll (MCI), for running the program under Mono on Linux.
 * Mono loads DllImport "winmm.dll" as libwinmm.so. It exports the two calls MciPlayer makes,
 * mciSendStringA and mciGetErrorStringA, and keeps each alias's state: it reads a file's real
 * length and picture size with FFmpeg's libavformat and plays by the clock. It draws no video.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>
#include <libavformat/avformat.h>

enum { OK, ERR_COMMAND, ERR_ALIAS, ERR_FILE, ERR_DUPLICATE, ERR_SYNTAX, ERR_RANGE };
static const char *errors[] = {
    "The command succeeded.",
    "Unknown command.",
    "No device is open under that alias.",
    "The file cannot be found or read.",
    "That alias is already open.",
    "The command is malformed or lacks a parameter.",
    "The value is out of range.",
};

enum { STOPPED, PLAYING, PAUSED };
struct device {
    char alias[64];
    long length, width, height;    /* from the file */
    int mode, repeat, audio;
    long position;                 /* at 'since' while playing, else the held position */
    double since;
    long long window;
    long dest[4], win[4];
    struct device *next;
};
static struct device *devices;

static double now_ms(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec * 1000.0 + t.tv_nsec / 1e6;
}

static struct device *find(const char *alias)
{
    struct device *d;
    for (d = devices; d; d = d->next)
        if (!strcasecmp(d->alias, alias))
            return d;
    return NULL;
}

/* Brings the position up to the clock: wraps with repeat, else stops at the length. */
static long position(struct device *d)
{
    if (d->mode == PLAYING) {
        long p = d->position + (long)(now_ms() - d->since);
        if (d->repeat && d->length > 0)
            p %= d->length;
        else if (p >= d->length) {
            d->mode = STOPPED;
            d->position = d->length;
            return d->length;
        }
        return p;
    }
    return d->position;
}

static void hold(struct device *d, int mode)
{
    d->position = position(d);
    d->mode = mode;
}

static int probe(const char *file, struct device *d)
{
    AVFormatContext *ctx = NULL;
    int video;
    if (avformat_open_input(&ctx, file, NULL, NULL) < 0)
        return ERR_FILE;
    if (avformat_find_stream_info(ctx, NULL) < 0) {
        avformat_close_input(&ctx);
        return ERR_FILE;
    }
    d->length = ctx->duration > 0 ? (long)(ctx->duration / (AV_TIME_BASE / 1000)) : 0;
    video = av_find_best_stream(ctx, AVMEDIA_TYPE_VIDEO, -1, -1, NULL, 0);
    if (video >= 0) {
        d->width = ctx->streams[video]->codecpar->width;
        d->height = ctx->streams[video]->codecpar->height;
    }
    avformat_close_input(&ctx);
    return OK;
}

/* Splits the command into words; a quoted part stays inside its word, without the quotes. */
static int split(char *s, char **words, int most)
{
    int n = 0;
    while (*s && n < most) {
        char *out;
        int quoted = 0;
        while (isspace((unsigned char)*s))
            s++;
        if (!*s)
            break;
        words[n++] = out = s;
        for (; *s && (quoted || !isspace((unsigned char)*s)); s++)
            if (*s == '"')
                quoted = !quoted;
            else
                *out++ = *s;
        if (*s)
            s++;
        *out = 0;
    }
    return n;
}

static int rect(char **words, long *r)
{
    char *end;
    int i;
    for (i = 0; i < 4; i++) {
        r[i] = strtol(words[i], &end, 10);
        if (*end)
            return ERR_SYNTAX;
    }
    return OK;
}

static int open_device(char **w, int n)
{
    struct device d = {0};
    const char *name = NULL, *file = strchr(w[1], '!') ? strchr(w[1], '!') + 1 : w[1];
    char path[4096], *c;
    int i, err;
    for (i = 2; i + 1 < n; i += 2)
        if (!strcasecmp(w[i], "alias"))
            name = w[i + 1];
        else if (!strcasecmp(w[i], "parent"))
            d.window = strtoll(w[i + 1], NULL, 10);
        else if (strcasecmp(w[i], "style"))
            return ERR_SYNTAX;
    if (i != n)
        return ERR_SYNTAX;
    if (!name)
        name = file;
    if (strlen(name) >= sizeof d.alias || strlen(file) >= sizeof path)
        return ERR_SYNTAX;
    if (find(name))
        return ERR_DUPLICATE;
    strcpy(path, file);
    for (c = path; *c; c++)
        if (*c == '\\')
            *c = '/';
    if ((err = probe(path, &d)))
        return err;
    strcpy(d.alias, name);
    d.audio = 1;
    d.dest[2] = d.win[2] = d.width;
    d.dest[3] = d.win[3] = d.height;
    d.next = devices;
    devices = malloc(sizeof d);
    *devices = d;
    return OK;
}

static int command(char *cmd, char *ret, unsigned len)
{
    static const char *verbs[] = {"open", "close", "play", "pause", "resume", "seek", "setaudio",
                                  "status", "where", "put", "window"};
    char *w[16];
    int n = split(cmd, w, 16), i;
    struct device *d, **link;
    for (i = 0; n && i < (int)(sizeof verbs / sizeof *verbs) && strcasecmp(w[0], verbs[i]); i++)
        ;
    if (!n || i == (int)(sizeof verbs / sizeof *verbs))
        return ERR_COMMAND;
    if (n < 2)
        return ERR_SYNTAX;
    if (!strcasecmp(w[0], "open"))
        return open_device(w, n);
    if (!(d = find(w[1])))
        return ERR_ALIAS;
    if (!strcasecmp(w[0], "close") && n == 2) {
        for (link = &devices; *link != d; link = &(*link)->next)
            ;
        *link = d->next;
        free(d);
    } else if (!strcasecmp(w[0], "play") && (n == 2 || (n == 3 && !strcasecmp(w[2], "repeat")))) {
        hold(d, PLAYING);
        if (d->position >= d->length && (n == 3 || d->length == 0))
            d->position = 0;
        d->repeat = n == 3;
        d->since = now_ms();
    } else if (!strcasecmp(w[0], "pause") && n == 2) {
        hold(d, PAUSED);
    } else if (!strcasecmp(w[0], "resume") && n == 2) {
        if (d->mode == PAUSED) {
            d->mode = PLAYING;
            d->since = now_ms();
        }
    } else if (!strcasecmp(w[0], "seek") && n == 4 && !strcasecmp(w[2], "to")) {
        char *end;
        long to = strtol(w[3], &end, 10);
        if (*end)
            return ERR_SYNTAX;
        if (to < 0 || to > d->length)
            return ERR_RANGE;
        d->mode = STOPPED;
        d->position = to;
    } else if (!strcasecmp(w[0], "setaudio") && n == 3 && (!strcasecmp(w[2], "on") || !strcasecmp(w[2], "off"))) {
        d->audio = !strcasecmp(w[2], "on");
    } else if (!strcasecmp(w[0], "status") && n >= 3) {
        static const char *modes[] = {"stopped", "playing", "paused"};
        long p = position(d);
        if (n == 3 && !strcasecmp(w[2], "length"))
            snprintf(ret, len, "%ld", d->length);
        else if (n == 3 && !strcasecmp(w[2], "position"))
            snprintf(ret, len, "%ld", p);
        else if (n == 3 && !strcasecmp(w[2], "mode"))
            snprintf(ret, len, "%s", modes[d->mode]);
        else if (n == 4 && !strcasecmp(w[2], "window") && !strcasecmp(w[3], "handle"))
            snprintf(ret, len, "%lld", d->window);
        else
            return ERR_SYNTAX;
    } else if (!strcasecmp(w[0], "where") && n == 3 && !strcasecmp(w[2], "source")) {
        snprintf(ret, len, "0 0 %ld %ld", d->width, d->height);
    } else if (!strcasecmp(w[0], "where") && n == 3 && !strcasecmp(w[2], "destination")) {
        snprintf(ret, len, "%ld %ld %ld %ld", d->dest[0], d->dest[1], d->dest[2], d->dest[3]);
    } else if (!strcasecmp(w[0], "put") && n == 8 && !strcasecmp(w[3], "at")
               && (!strcasecmp(w[2], "window") || !strcasecmp(w[2], "destination"))) {
        long r[4];
        if (rect(w + 4, r))
            return ERR_SYNTAX;
        if (!strcasecmp(w[2], "window")) {
            memcpy(d->win, r, sizeof r);
            d->dest[0] = d->dest[1] = 0;
            d->dest[2] = r[2];
            d->dest[3] = r[3];
        } else
            memcpy(d->dest, r, sizeof r);
    } else if (!strcasecmp(w[0], "window") && n == 4 && !strcasecmp(w[2], "handle")) {
        char *end;
        long long h = strtoll(w[3], &end, 10);
        if (*end)
            return ERR_SYNTAX;
        d->window = h;
    } else
        return ERR_SYNTAX;
    return OK;
}

int mciSendStringA(const char *cmd, char *ret, unsigned len, void *callback)
{
    char copy[8192], none[256];
    (void)callback;
    if (!ret || !len) {
        ret = none;
        len = sizeof none;
    }
    ret[0] = 0;
    snprintf(copy, sizeof copy, "%s", cmd ? cmd : "");
    return command(copy, ret, len);
}

int mciGetErrorStringA(int code, char *text, unsigned len)
{
    if (code < 0 || code >= (int)(sizeof errors / sizeof *errors))
        return 0;
    snprintf(text, len, "%s", errors[code]);
    return 1;
}
