/* Stand-in for kernel32.dll (part of stubs/winapi, not Windows): one CD-ROM drive, D:, holding the
 * stand-in disc of disc.h (the folder named by CDROM_DISC; no medium without it). It answers what
 * cdripper's Scsi.Spti calls: GetLogicalDriveStringsA, GetDriveTypeA, CreateFileA("\\.\D:"),
 * CloseHandle and DeviceIoControl with IOCTL_SCSI_GET_ADDRESS, IOCTL_SCSI_GET_CAPABILITIES and
 * IOCTL_SCSI_PASS_THROUGH_DIRECT carrying INQUIRY, TEST UNIT READY, READ TOC (formats 0 and 2) and
 * READ CD. Structures as on 64-bit Windows: ULONG is 32 bits, pointers 64. */
#include "disc.h"
#include <stdint.h>
#include <string.h>
#include <strings.h>

#define DRIVE_NO_ROOT_DIR 1
#define DRIVE_FIXED 3
#define DRIVE_CDROM 5
#define IOCTL_SCSI_PASS_THROUGH_DIRECT 0x4D014
#define IOCTL_SCSI_GET_CAPABILITIES 0x41010
#define IOCTL_SCSI_GET_ADDRESS 0x41018
#define MAX_TRANSFER 65536
#define INVALID_HANDLE_VALUE ((void *)(intptr_t)-1)

/* sense keys and additional sense codes */
#define NOT_READY 0x02
#define ILLEGAL_REQUEST 0x05
#define INVALID_OPCODE 0x20
#define LBA_OUT_OF_RANGE 0x21
#define INVALID_FIELD 0x24
#define NO_MEDIA 0x3A

typedef struct {
	uint16_t Length;
	uint8_t ScsiStatus, PathId, TargetId, Lun, CdbLength, SenseInfoLength, DataIn;
	uint32_t DataTransferLength, TimeOutValue;
	void *DataBuffer;
	uint32_t SenseInfoOffset;
	uint8_t Cdb[16];
} SCSI_PASS_THROUGH_DIRECT;

typedef struct {
	uint32_t Length;
	uint8_t PortNumber, PathId, TargetId, Lun;
} SCSI_ADDRESS;

typedef struct {
	uint32_t Length, MaximumTransferLength, MaximumPhysicalPages, SupportedAsynchronousEvents, AlignmentMask;
	uint8_t TaggedQueuing, AdapterScansDown, AdapterUsesPio;
} IO_SCSI_CAPABILITIES;

static disc drive_disc;
static int drive_handle;	/* its address is the handle of the open drive */
static int open_count;

uint32_t GetLogicalDriveStringsA(uint32_t size, char *buf)
{
	static const char roots[] = "C:\\\0D:\\\0";	/* a fixed disk and the CD-ROM drive */

	if (size < sizeof roots)
		return sizeof roots;
	memcpy(buf, roots, sizeof roots);
	return sizeof roots - 1;
}

uint32_t GetDriveTypeA(const char *root)
{
	if (!root)
		return DRIVE_NO_ROOT_DIR;
	if (!strcasecmp(root, "D:\\") || !strcasecmp(root, "D:"))
		return DRIVE_CDROM;
	if (!strcasecmp(root, "C:\\") || !strcasecmp(root, "C:"))
		return DRIVE_FIXED;
	return DRIVE_NO_ROOT_DIR;
}

void *CreateFileA(const char *name, uint32_t access, uint32_t share, void *security, uint32_t disposition,
		  uint32_t flags, void *template_file)
{
	if (!name || strcasecmp(name, "\\\\.\\D:"))
		return INVALID_HANDLE_VALUE;
	open_count++;
	return &drive_handle;
}

int32_t CloseHandle(void *h)
{
	if (h != &drive_handle || open_count == 0)
		return 0;
	open_count--;
	return 1;
}

/* Ends a command with CHECK CONDITION and fixed-format sense data. */
static void check_condition(SCSI_PASS_THROUGH_DIRECT *s, uint8_t key, uint8_t asc)
{
	uint8_t *sense = (uint8_t *)s + s->SenseInfoOffset;
	uint8_t n = s->SenseInfoLength < 18 ? s->SenseInfoLength : 18;

	memset(sense, 0, n);
	if (n > 0)
		sense[0] = 0x70;
	if (n > 2)
		sense[2] = key;
	if (n > 7)
		sense[7] = 10;
	if (n > 12)
		sense[12] = asc;
	s->ScsiStatus = 2;
	s->SenseInfoLength = n;
	s->DataTransferLength = 0;
}

/* Ends a command with GOOD, handing over at most the length the caller asked for. */
static void good(SCSI_PASS_THROUGH_DIRECT *s, const uint8_t *data, uint32_t len)
{
	if (len > s->DataTransferLength)
		len = s->DataTransferLength;
	if (len)
		memcpy(s->DataBuffer, data, len);
	s->DataTransferLength = len;
	s->ScsiStatus = 0;
	s->SenseInfoLength = 0;
}

/* An address as READ TOC gives it: 0 M S F (LBA + 150 frames), or the LBA big-endian. */
static void put_address(uint8_t *p, long lba, int msf)
{
	if (msf) {
		long f = lba + 150;
		p[0] = 0;
		p[1] = (uint8_t)(f / 4500);
		p[2] = (uint8_t)(f / 75 % 60);
		p[3] = (uint8_t)(f % 75);
	} else {
		p[0] = (uint8_t)(lba >> 24);
		p[1] = (uint8_t)(lba >> 16);
		p[2] = (uint8_t)(lba >> 8);
		p[3] = (uint8_t)lba;
	}
}

/* One full-TOC descriptor of session 1 (ADR 1, audio): POINT and its PMIN:PSEC:PFRAME. */
static uint8_t *full_entry(uint8_t *p, uint8_t point, uint8_t pmin, uint8_t psec, uint8_t pframe)
{
	memset(p, 0, 11);
	p[0] = 1;
	p[1] = 0x10;
	p[3] = point;
	p[8] = pmin;
	p[9] = psec;
	p[10] = pframe;
	return p + 11;
}

static void read_toc(SCSI_PASS_THROUGH_DIRECT *s)
{
	static uint8_t toc[4 + (DISC_MAX_TRACKS + 3) * 11];
	const uint8_t *cdb = s->Cdb;
	int msf = cdb[1] & 2, format = cdb[2] & 0x0F, first = cdb[6], i;
	uint8_t *p = toc + 4;
	uint8_t a[4];
	size_t len;

	if (format == 0) {
		/* formatted TOC: the tracks from `first` on, then the lead-out AA */
		if (first > drive_disc.count) {
			check_condition(s, ILLEGAL_REQUEST, INVALID_FIELD);
			return;
		}
		for (i = first ? first : 1; i <= drive_disc.count + 1; i++) {
			memset(p, 0, 8);
			p[1] = 0x10;
			p[2] = i > drive_disc.count ? 0xAA : (uint8_t)i;
			put_address(p + 4, i > drive_disc.count ? disc_leadout(&drive_disc) : drive_disc.t[i - 1].start, msf);
			p += 8;
		}
		toc[2] = 1;
		toc[3] = (uint8_t)drive_disc.count;
	} else if (format == 2) {
		/* full TOC of the one session, always in MSF: A0 first track, A1 last, A2 lead-out */
		p = full_entry(p, 0xA0, 1, 0x00, 0);
		p = full_entry(p, 0xA1, (uint8_t)drive_disc.count, 0, 0);
		put_address(a, disc_leadout(&drive_disc), 1);
		p = full_entry(p, 0xA2, a[1], a[2], a[3]);
		for (i = 0; i < drive_disc.count; i++) {
			put_address(a, drive_disc.t[i].start, 1);
			p = full_entry(p, (uint8_t)(i + 1), a[1], a[2], a[3]);
		}
		toc[2] = 1;
		toc[3] = 1;
	} else {
		check_condition(s, ILLEGAL_REQUEST, INVALID_FIELD);
		return;
	}
	len = (size_t)(p - toc);
	toc[0] = (uint8_t)((len - 2) >> 8);
	toc[1] = (uint8_t)(len - 2);
	/* the allocation length of the CDB bounds the transfer too */
	good(s, toc, (uint32_t)len < (uint32_t)(cdb[7] << 8 | cdb[8]) ? (uint32_t)len : (uint32_t)(cdb[7] << 8 | cdb[8]));
}

static void read_cd(SCSI_PASS_THROUGH_DIRECT *s)
{
	const uint8_t *cdb = s->Cdb;
	long lba = (int32_t)((uint32_t)cdb[2] << 24 | cdb[3] << 16 | cdb[4] << 8 | cdb[5]);
	int sectors = cdb[6] << 16 | cdb[7] << 8 | cdb[8];

	/* only whole audio sectors (user data bit of byte 9) into a buffer that holds them */
	if (!(cdb[9] & 0x10) || (uint32_t)sectors * DISC_SECTOR > s->DataTransferLength) {
		check_condition(s, ILLEGAL_REQUEST, INVALID_FIELD);
		return;
	}
	if (!disc_read(&drive_disc, lba, sectors, s->DataBuffer)) {
		check_condition(s, ILLEGAL_REQUEST, LBA_OUT_OF_RANGE);
		return;
	}
	s->DataTransferLength = (uint32_t)sectors * DISC_SECTOR;
	s->ScsiStatus = 0;
	s->SenseInfoLength = 0;
}

static void inquiry(SCSI_PASS_THROUGH_DIRECT *s)
{
	uint8_t data[36] = { 0x05, 0x80, 0x00, 0x02, 31 };	/* CD/DVD device, removable medium */

	memcpy(data + 8, "STANDIN CD-ROM DRIVE    1.0 ", 28);
	good(s, data, (uint32_t)(s->Cdb[3] << 8 | s->Cdb[4]) < sizeof data ? (uint32_t)(s->Cdb[3] << 8 | s->Cdb[4]) : sizeof data);
}

static void pass_through(SCSI_PASS_THROUGH_DIRECT *s)
{
	uint8_t op = s->Cdb[0];

	if (op == 0x12) {
		inquiry(s);
		return;
	}
	if (op != 0x00 && op != 0x43 && op != 0xBE) {
		check_condition(s, ILLEGAL_REQUEST, INVALID_OPCODE);
		return;
	}
	/* the disc is looked at anew for each medium command, so a changed folder is a changed disc */
	if (!disc_load(&drive_disc)) {
		check_condition(s, NOT_READY, NO_MEDIA);
		return;
	}
	if (op == 0x00)
		good(s, NULL, 0);
	else if (op == 0x43)
		read_toc(s);
	else
		read_cd(s);
}

int32_t DeviceIoControl(void *h, uint32_t code, void *in, uint32_t in_size, void *out, uint32_t out_size,
			uint32_t *returned, void *overlapped)
{
	if (h != &drive_handle || open_count == 0)
		return 0;
	switch (code) {
	case IOCTL_SCSI_GET_ADDRESS: {
		SCSI_ADDRESS a = { sizeof a, 1, 0, 0, 0 };	/* port 1, bus 0, target 0, LUN 0 */
		if (out_size < sizeof a)
			return 0;
		memcpy(out, &a, sizeof a);
		*returned = sizeof a;
		return 1;
	}
	case IOCTL_SCSI_GET_CAPABILITIES: {
		IO_SCSI_CAPABILITIES c = { sizeof c, MAX_TRANSFER, MAX_TRANSFER / 4096 + 1, 0, 1, 0, 0, 0 };
		if (out_size < sizeof c)
			return 0;
		memcpy(out, &c, sizeof c);
		*returned = sizeof c;
		return 1;
	}
	case IOCTL_SCSI_PASS_THROUGH_DIRECT: {
		SCSI_PASS_THROUGH_DIRECT *s = in;
		if (in_size < sizeof *s || out_size < sizeof *s || s->Length != sizeof *s || s->CdbLength > 16 ||
		    s->SenseInfoOffset + s->SenseInfoLength > in_size ||
		    s->DataTransferLength > MAX_TRANSFER || (s->DataTransferLength && !s->DataBuffer))
			return 0;
		pass_through(s);
		if (out != in)
			memcpy(out, in, out_size < in_size ? out_size : in_size);
		*returned = out_size;
		return 1;
	}
	}
	return 0;
}
