/* Stand-in for wmvcore.dll (part of stubs/winapi, not the Windows Media Format runtime): Windows
 * Media is not rebuilt here. The create functions cdripper declares hand back no object and fail
 * with E_NOTIMPL, so the WMA encoder lists no codec and the WMF decoder opens no file. */
#include <stddef.h>
#include <stdint.h>

#define E_NOTIMPL ((int32_t)0x80004001)

int32_t WMCreateProfileManager(void **profile_manager)
{
	if (profile_manager)
		*profile_manager = NULL;
	return E_NOTIMPL;
}

int32_t WMCreateWriter(void *cert, void **writer)
{
	if (writer)
		*writer = NULL;
	return E_NOTIMPL;
}

int32_t WMCreateSyncReader(void *cert, uint32_t rights, void **sync_reader)
{
	if (sync_reader)
		*sync_reader = NULL;
	return E_NOTIMPL;
}
