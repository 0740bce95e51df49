/* Stand-in CD: reads the disc folder (see disc.h). */
#include "disc.h"
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static int by_name(const void *a, const void *b)
{
	return strcmp(*(char *const *)a, *(char *const *)b);
}

static unsigned long le32(const unsigned char *p)
{
	return p[0] | (p[1] << 8) | (p[2] << 16) | ((unsigned long)p[3] << 24);
}

/* Finds the "data" chunk of a RIFF/WAVE file. */
static int wav_data(const char *path, long *offset, long *bytes)
{
	unsigned char h[12];
	FILE *f = fopen(path, "rb");
	int found = 0;

	if (!f)
		return 0;
	if (fread(h, 1, 12, f) == 12 && !memcmp(h, "RIFF", 4) && !memcmp(h + 8, "WAVE", 4)) {
		while (fread(h, 1, 8, f) == 8) {
			unsigned long size = le32(h + 4);
			if (!memcmp(h, "data", 4)) {
				*offset = ftell(f);
				*bytes = (long)size;
				found = 1;
				break;
			}
			if (fseek(f, (long)(size + (size & 1)), SEEK_CUR))
				break;
		}
	}
	fclose(f);
	return found;
}

int disc_load(disc *d)
{
	const char *dir = getenv("CDROM_DISC");
	char *names[DISC_MAX_TRACKS];
	struct dirent *e;
	DIR *dp;
	int n = 0, i;
	long lba = 0;

	d->count = 0;
	if (!dir || !*dir || !(dp = opendir(dir)))
		return 0;
	while ((e = readdir(dp)) && n < DISC_MAX_TRACKS) {
		size_t len = strlen(e->d_name);
		if (len > 4 && !strcasecmp(e->d_name + len - 4, ".wav"))
			names[n++] = strdup(e->d_name);
	}
	closedir(dp);
	qsort(names, n, sizeof *names, by_name);
	for (i = 0; i < n; i++) {
		disc_track *t = &d->t[d->count];
		snprintf(t->path, sizeof t->path, "%s/%s", dir, names[i]);
		free(names[i]);
		if (!wav_data(t->path, &t->data_offset, &t->data_bytes))
			continue;
		t->start = lba;
		t->frames = (t->data_bytes + DISC_SECTOR - 1) / DISC_SECTOR;
		lba += t->frames;
		d->count++;
	}
	return d->count;
}

long disc_leadout(const disc *d)
{
	return d->count ? d->t[d->count - 1].start + d->t[d->count - 1].frames : 0;
}

int disc_read(const disc *d, long lba, int sectors, unsigned char *buf)
{
	if (lba < 0 || sectors < 0 || lba + sectors > disc_leadout(d))
		return 0;
	memset(buf, 0, (size_t)sectors * DISC_SECTOR);
	while (sectors > 0) {
		const disc_track *t = d->t;
		long pos, want;
		FILE *f;
		int n;

		while (lba >= t->start + t->frames)
			t++;
		n = (int)(t->start + t->frames - lba);
		if (n > sectors)
			n = sectors;
		pos = (lba - t->start) * DISC_SECTOR;
		want = (long)n * DISC_SECTOR;
		if (pos + want > t->data_bytes)
			want = t->data_bytes - pos;
		if (!(f = fopen(t->path, "rb")))
			return 0;
		if (fseek(f, t->data_offset + pos, SEEK_SET) || fread(buf, 1, (size_t)want, f) != (size_t)want) {
			fclose(f);
			return 0;
		}
		fclose(f);
		buf += (size_t)n * DISC_SECTOR;
		lba += n;
		sectors -= n;
	}
	return 1;
}
