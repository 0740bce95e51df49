/* Stand-in for the audio CD in the drive (part of stubs/winapi, not the real device).
 * The disc is the folder named by the environment variable CDROM_DISC: each WAV file in it
 * (44.1 kHz, 16-bit, stereo) is one audio track, in name order. Track 1 starts at LBA 0 and each
 * track follows the one before it; a sector is 2352 bytes (1/75 s). With CDROM_DISC unset, or a
 * folder without WAV files, there is no medium. */
#ifndef DISC_H
#define DISC_H

#define DISC_SECTOR 2352
#define DISC_MAX_TRACKS 99

typedef struct {
	char path[4096];
	long data_offset;	/* byte offset of the PCM data in the file */
	long data_bytes;	/* bytes of PCM data */
	long start;		/* first LBA */
	long frames;		/* sectors, the last one padded with silence */
} disc_track;

typedef struct {
	int count;
	disc_track t[DISC_MAX_TRACKS];
} disc;

/* Reads the folder; returns the number of tracks, 0 when there is no medium. */
int disc_load(disc *d);
/* The LBA after the last track (the lead-out). */
long disc_leadout(const disc *d);
/* Copies `sectors` raw sectors from `lba` into buf; returns 0 when they lie outside the disc. */
int disc_read(const disc *d, long lba, int sectors, unsigned char *buf);

#endif
