/* Stand-in for the MCI cdaudio device of winmm.dll (part of stubs/winapi, not Windows): mciSendString
 * answers the command strings MusicHelper's CdAudio class sends, for the disc of disc.h. Playing makes
 * no sound: the position runs with the clock from "from" to "to" (or the end of the disc).
 * Positions are kept in frames (1/75 s, one sector); time formats milliseconds, msf and tmsf. */
#include "disc.h"
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>

/* MCI error numbers (MCIERR_BASE 256 + n) */
#define ERR_KEYWORD 259		/* MCIERR_UNRECOGNIZED_KEYWORD */
#define ERR_COMMAND 261		/* MCIERR_UNRECOGNIZED_COMMAND */
#define ERR_DEVICE 263		/* MCIERR_INVALID_DEVICE_NAME */
#define ERR_OPEN 265		/* MCIERR_DEVICE_OPEN */
#define ERR_OVERFLOW 268	/* MCIERR_PARAM_OVERFLOW */
#define ERR_INTEGER 270		/* MCIERR_BAD_INTEGER */
#define ERR_MISSING 273		/* MCIERR_MISSING_PARAMETER */
#define ERR_NOT_READY 276	/* MCIERR_DEVICE_NOT_READY */
#define ERR_RANGE 282		/* MCIERR_OUTOFRANGE */

enum { MSF, MS, TMSF };
static disc d;
static int opened, format;	/* format: msf is the device's default */
static char alias[64];
static volatile int playing;
static long from, to;		/* while playing: start and end; stopped: the position is `from` */
static double t0;

static double now(void)
{
	struct timespec ts;
	clock_gettime(CLOCK_MONOTONIC, &ts);
	return ts.tv_sec + ts.tv_nsec / 1e9;
}

static long here(void)
{
	if (playing) {
		long p = from + (long)((now() - t0) * 75);
		if (p < to)
			return p;
		playing = 0;
		from = to;
	}
	return from;
}

static int track_at(long p)
{
	int i = 0;
	while (i + 1 < d.count && p >= d.t[i + 1].start)
		i++;
	return i;
}

/* Parses a position in the time format: ms "n", msf "m[:s[:f]]", tmsf "t[:m[:s[:f]]]". */
static int parse(const char *s, long *p)
{
	long a[4] = {0, 0, 0, 0};
	int n = 0, max = format == MS ? 1 : format == MSF ? 3 : 4;
	char *e;

	for (;;) {
		if (*s < '0' || *s > '9' || n == max)
			return ERR_INTEGER;
		a[n++] = strtol(s, &e, 10);
		if (!*e)
			break;
		if (*e != ':')
			return ERR_INTEGER;
		s = e + 1;
	}
	if (format == MS)
		*p = (a[0] * 75 + 500) / 1000;
	else if (format == MSF)
		*p = (a[0] * 60 + a[1]) * 75 + a[2];
	else {
		if (a[0] < 1 || a[0] > d.count)
			return ERR_RANGE;
		*p = d.t[a[0] - 1].start + (a[1] * 60 + a[2]) * 75 + a[3];
	}
	return *p > disc_leadout(&d) ? ERR_RANGE : 0;
}

static int reply(char *ret, unsigned int len, const char *fmt, ...)
{
	va_list ap;
	int n;

	va_start(ap, fmt);
	n = vsnprintf(ret, ret ? len : 0, fmt, ap);
	va_end(ap);
	return ret && (unsigned int)n >= len ? ERR_OVERFLOW : 0;
}

/* A length (is_len) or a position in the time format; lengths are msf in tmsf. */
static int put_time(char *ret, unsigned int len, long p, int is_len)
{
	if (format == MS)
		return reply(ret, len, "%ld", p * 1000 / 75);
	if (format == TMSF && !is_len) {
		int t = track_at(p);
		p -= d.t[t].start;
		return reply(ret, len, "%02d:%02ld:%02ld:%02ld", t + 1, p / 4500, p / 75 % 60, p % 75);
	}
	return reply(ret, len, "%02ld:%02ld:%02ld", p / 4500, p / 75 % 60, p % 75);
}

static int is(const char *w, const char *k)
{
	return w && !strcasecmp(w, k);
}

/* "track <n>" at w: sets *t to the track's index, or -1 when absent. */
static int track_arg(char **w, int *t)
{
	*t = -1;
	if (!is(w[0], "track"))
		return w[0] ? ERR_KEYWORD : 0;
	if (!w[1] || w[2])
		return w[1] ? ERR_KEYWORD : ERR_MISSING;
	*t = atoi(w[1]) - 1;
	return *t < 0 || *t >= d.count ? ERR_RANGE : 0;
}

static int status(char **w, char *ret, unsigned int len)
{
	int t, err;

	if (is(w[0], "media") && is(w[1], "present") && !w[2]) {
		if (!playing)
			disc_load(&d);
		return reply(ret, len, "%s", d.count ? "true" : "false");
	}
	if (is(w[0], "mode") && !w[1]) {
		here();
		return reply(ret, len, "%s", !d.count ? "not ready" : playing ? "playing" : "stopped");
	}
	if (is(w[0], "number") && is(w[1], "of") && is(w[2], "tracks") && !w[3])
		return reply(ret, len, "%d", d.count);
	if (!d.count)
		return ERR_NOT_READY;
	if (is(w[0], "current") && is(w[1], "track") && !w[2])
		return reply(ret, len, "%d", track_at(here()) + 1);
	if (is(w[0], "length")) {
		if ((err = track_arg(w + 1, &t)))
			return err;
		return put_time(ret, len, t < 0 ? disc_leadout(&d) : d.t[t].frames, 1);
	}
	if (is(w[0], "position")) {
		if ((err = track_arg(w + 1, &t)))
			return err;
		return put_time(ret, len, t < 0 ? here() : d.t[t].start, 0);
	}
	return ERR_KEYWORD;
}

static int play(char **w)
{
	long f = here(), e = disc_leadout(&d);
	int wait = 0, err;

	if (!d.count)
		return ERR_NOT_READY;
	for (; *w; w++) {
		if (is(w[0], "wait"))
			wait = 1;
		else if (is(w[0], "from") || is(w[0], "to")) {
			if (!w[1])
				return ERR_MISSING;
			if ((err = parse(w[1], is(w[0], "from") ? &f : &e)))
				return err;
			w++;
		} else
			return ERR_KEYWORD;
	}
	if (e < f)
		return ERR_RANGE;
	from = f;
	to = e;
	t0 = now();
	playing = 1;
	while (wait && (here(), playing)) {
		struct timespec ts = {0, 10000000};
		nanosleep(&ts, NULL);
	}
	return 0;
}

static int run(char **w, char *ret, unsigned int len)
{
	if (!w[0])
		return ERR_COMMAND;
	if (!w[1])
		return ERR_DEVICE;
	if (is(w[0], "open")) {
		if (!is(w[1], "cdaudio"))
			return ERR_DEVICE;
		if (opened)
			return ERR_OPEN;
		for (w += 2; *w; w++) {
			if (is(w[0], "alias") && w[1])
				snprintf(alias, sizeof alias, "%s", *++w);
			else if (!is(w[0], "shareable") && !is(w[0], "wait"))
				return ERR_KEYWORD;
		}
		disc_load(&d);
		opened = 1;
		playing = 0;
		from = 0;
		return reply(ret, len, "1");	/* the device id */
	}
	if (!opened || !(is(w[1], "cdaudio") || is(w[1], alias)))
		return ERR_DEVICE;
	if (is(w[0], "close")) {
		opened = playing = 0;
		alias[0] = 0;
		return 0;
	}
	if (is(w[0], "stop")) {
		from = here();
		playing = 0;
		return 0;
	}
	if (is(w[0], "play"))
		return play(w + 2);
	if (is(w[0], "status"))
		return status(w + 2, ret, len);
	if (is(w[0], "set") && is(w[2], "time") && is(w[3], "format") && w[4] && !w[5]) {
		int f = is(w[4], "milliseconds") || is(w[4], "ms") ? MS : is(w[4], "msf") ? MSF : is(w[4], "tmsf") ? TMSF : -1;
		if (f < 0)
			return ERR_KEYWORD;
		format = f;
		return 0;
	}
	return ERR_COMMAND;
}

unsigned int mciSendStringA(const char *command, char *ret, unsigned int retLen, void *hwndCallback)
{
	char buf[512], *w[16], *s, *sp;
	int n = 0;

	(void)hwndCallback;
	if (ret && retLen)
		ret[0] = 0;
	snprintf(buf, sizeof buf, "%s", command ? command : "");
	for (s = strtok_r(buf, " \t", &sp); s && n < 15; s = strtok_r(NULL, " \t", &sp))
		w[n++] = s;
	w[n] = NULL;
	/* a trailing "wait" is accepted on every command; only play waits, and it reads it itself */
	if (n > 2 && is(w[n - 1], "wait") && !is(w[0], "play"))
		w[--n] = NULL;
	return (unsigned int)run(w, ret, retLen);
}

unsigned int mciSendString(const char *, char *, unsigned int, void *) __attribute__((alias("mciSendStringA")));
