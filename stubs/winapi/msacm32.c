/* Stand-in for msacm32.dll (part of stubs/winapi, not Windows' Audio Compression Manager): the ACM
 * stream calls cdripper's DecoderWAV makes, converting PCM to PCM: 8- or 16-bit samples in, 8- or
 * 16-bit out, at the same rate and channel count. Structures as on Windows x64 (DWORD 32-bit,
 * pointers and DWORD_PTR 64-bit). */
#include <stdint.h>
#include <stdlib.h>

typedef uint32_t DWORD;
typedef uint32_t MMRESULT;

typedef struct {
	uint16_t wFormatTag, nChannels;
	DWORD nSamplesPerSec, nAvgBytesPerSec;
	uint16_t nBlockAlign, wBitsPerSample, cbSize;
} WAVEFORMATEX;

/* The fields up to dwDstUser; the driver's reserved DWORDs after them are not used here. */
typedef struct {
	DWORD cbStruct, fdwStatus;
	uintptr_t dwUser;
	uint8_t *pbSrc;
	DWORD cbSrcLength, cbSrcLengthUsed;
	uintptr_t dwSrcUser;
	uint8_t *pbDst;
	DWORD cbDstLength, cbDstLengthUsed;
	uintptr_t dwDstUser;
} ACMSTREAMHEADER;

typedef struct {
	WAVEFORMATEX src, dst;
} *HACMSTREAM;

#define MMSYSERR_INVALHANDLE 5
#define MMSYSERR_NOMEM 7
#define ACMERR_NOTPOSSIBLE 512
#define ACMERR_UNPREPARED 514
#define ACM_STREAMSIZEF_DESTINATION 1
#define ACMSTREAMHEADER_STATUSF_DONE 0x10000
#define ACMSTREAMHEADER_STATUSF_PREPARED 0x20000

static int pcm(const WAVEFORMATEX *f)
{
	return f->wFormatTag == 1 && f->nChannels > 0 && (f->wBitsPerSample == 8 || f->wBitsPerSample == 16)
	    && f->nBlockAlign == f->nChannels * f->wBitsPerSample / 8;
}

MMRESULT acmStreamOpen(HACMSTREAM *phas, void *had, const WAVEFORMATEX *src, const WAVEFORMATEX *dst,
		       void *filter, uintptr_t callback, uintptr_t instance, DWORD fdwOpen)
{
	if (!pcm(src) || !pcm(dst) || src->nChannels != dst->nChannels || src->nSamplesPerSec != dst->nSamplesPerSec)
		return ACMERR_NOTPOSSIBLE;
	if (!(*phas = malloc(sizeof(**phas))))
		return MMSYSERR_NOMEM;
	(*phas)->src = *src;
	(*phas)->dst = *dst;
	return 0;
}

MMRESULT acmStreamClose(HACMSTREAM has, DWORD fdwClose)
{
	if (!has)
		return MMSYSERR_INVALHANDLE;
	free(has);
	return 0;
}

/* Whole blocks only: source bytes to destination bytes, or with ACM_STREAMSIZEF_DESTINATION the
 * source bytes that fill a destination of cbInput bytes. */
MMRESULT acmStreamSize(HACMSTREAM has, DWORD cbInput, DWORD *pdwOutputBytes, DWORD fdwSize)
{
	if (fdwSize & ACM_STREAMSIZEF_DESTINATION)
		*pdwOutputBytes = cbInput / has->dst.nBlockAlign * has->src.nBlockAlign;
	else
		*pdwOutputBytes = cbInput / has->src.nBlockAlign * has->dst.nBlockAlign;
	return 0;
}

MMRESULT acmStreamPrepareHeader(HACMSTREAM has, ACMSTREAMHEADER *pash, DWORD fdwPrepare)
{
	pash->fdwStatus |= ACMSTREAMHEADER_STATUSF_PREPARED;
	return 0;
}

MMRESULT acmStreamUnprepareHeader(HACMSTREAM has, ACMSTREAMHEADER *pash, DWORD fdwUnprepare)
{
	pash->fdwStatus &= ~(DWORD)ACMSTREAMHEADER_STATUSF_PREPARED;
	return 0;
}

/* Converts the whole blocks that fit both buffers; 8-bit samples are unsigned, 16-bit signed
 * little-endian. PCM holds nothing back, so the START and END flags change nothing. */
MMRESULT acmStreamConvert(HACMSTREAM has, ACMSTREAMHEADER *pash, DWORD fdwConvert)
{
	DWORD blocks, n, i;
	int v;

	if (!(pash->fdwStatus & ACMSTREAMHEADER_STATUSF_PREPARED))
		return ACMERR_UNPREPARED;
	blocks = pash->cbSrcLength / has->src.nBlockAlign;
	if (blocks > pash->cbDstLength / has->dst.nBlockAlign)
		blocks = pash->cbDstLength / has->dst.nBlockAlign;
	n = blocks * has->src.nChannels;
	for (i = 0; i < n; i++) {
		if (has->src.wBitsPerSample == 8)
			v = (pash->pbSrc[i] - 128) * 256;
		else
			v = (int16_t)(pash->pbSrc[2 * i] | pash->pbSrc[2 * i + 1] << 8);
		if (has->dst.wBitsPerSample == 8) {
			pash->pbDst[i] = (uint8_t)((v >> 8) + 128);
		} else {
			pash->pbDst[2 * i] = (uint8_t)v;
			pash->pbDst[2 * i + 1] = (uint8_t)(v >> 8);
		}
	}
	pash->cbSrcLengthUsed = blocks * has->src.nBlockAlign;
	pash->cbDstLengthUsed = blocks * has->dst.nBlockAlign;
	pash->fdwStatus |= ACMSTREAMHEADER_STATUSF_DONE;
	return 0;
}
