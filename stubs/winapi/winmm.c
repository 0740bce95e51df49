/* Stand-in for winmm.dll: the mmio RIFF file functions (see mci.c for the MCI cdaudio device).
 * Part of stubs/winapi, not Windows: what cdripper's DecoderWAV calls to find a WAV file's chunks,
 * done on the file itself. Files open for reading only; the MMIOINFO options (memory files, I/O
 * procedures, buffer sizes) are not there, the caller passes a zeroed one. */
#include <stdint.h>
#include <stdio.h>

typedef FILE *HMMIO;
typedef uint32_t FOURCC;

typedef struct {
	FOURCC ckid;
	uint32_t cksize;
	FOURCC fccType;
	uint32_t dwDataOffset;
	uint32_t dwFlags;
} MMCKINFO;

#define MMIOERR_CHUNKNOTFOUND 265
#define MMIO_FINDCHUNK 0x10
#define MMIO_FINDRIFF 0x20
#define MMIO_FINDLIST 0x40
#define FCC(a, b, c, d) ((FOURCC)(a) | (FOURCC)(b) << 8 | (FOURCC)(c) << 16 | (FOURCC)(d) << 24)

HMMIO mmioOpen(const char *name, void *info, uint32_t flags)
{
	return fopen(name, "rb");
}

uint32_t mmioClose(HMMIO h, uint32_t flags)
{
	fclose(h);
	return 0;
}

/* Up to four characters, padded with blanks. */
FOURCC mmioStringToFOURCC(const char *s, uint32_t flags)
{
	unsigned char c[4] = { ' ', ' ', ' ', ' ' };
	int i;

	for (i = 0; i < 4 && s[i]; i++)
		c[i] = s[i];
	return FCC(c[0], c[1], c[2], c[3]);
}

int32_t mmioSeek(HMMIO h, int32_t offset, int origin)
{
	return fseek(h, offset, origin) ? -1 : (int32_t)ftell(h);
}

static int read32(HMMIO h, uint32_t *v)
{
	unsigned char b[4];

	if (fread(b, 1, 4, h) != 4)
		return 0;
	*v = FCC(b[0], b[1], b[2], b[3]);
	return 1;
}

/* Searches from the current position (within the parent chunk, if given) for the chunk the flags
 * ask for, skipping the others (their data padded to an even length), and leaves the file at the
 * chunk's data, past the form or list type of a RIFF or LIST chunk. */
uint32_t mmioDescend(HMMIO h, MMCKINFO *ck, const MMCKINFO *parent, uint32_t flags)
{
	long end = parent ? (long)parent->dwDataOffset + parent->cksize : -1;
	uint32_t id, size, type;
	long pos;
	int list, found;

	for (;;) {
		pos = ftell(h);
		if ((end >= 0 && pos + 8 > end) || !read32(h, &id) || !read32(h, &size))
			return MMIOERR_CHUNKNOTFOUND;
		list = id == FCC('R', 'I', 'F', 'F') || id == FCC('L', 'I', 'S', 'T');
		type = 0;
		if (list && !read32(h, &type))
			return MMIOERR_CHUNKNOTFOUND;
		if (flags & MMIO_FINDCHUNK)
			found = id == ck->ckid;
		else if (flags & MMIO_FINDRIFF)
			found = id == FCC('R', 'I', 'F', 'F') && type == ck->fccType;
		else if (flags & MMIO_FINDLIST)
			found = id == FCC('L', 'I', 'S', 'T') && type == ck->fccType;
		else
			found = 1;
		if (found) {
			ck->ckid = id;
			ck->cksize = size;
			ck->fccType = type;
			ck->dwDataOffset = pos + 8;
			ck->dwFlags = 0;
			return 0;
		}
		if (fseek(h, pos + 8 + size + (size & 1), SEEK_SET))
			return MMIOERR_CHUNKNOTFOUND;
	}
}
