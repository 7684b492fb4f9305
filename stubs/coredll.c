/* Stand-in for PlaySound of Windows CE's CoreDll.DLL, which drives the sound device.
   It plays nothing: each call writes one line to standard error with the byte count of the
   in-memory WAV it was given (from its RIFF header) and the flags. */
#include <stdio.h>
#include <string.h>

int PlaySound(const unsigned char *sound, void *module, int flags)
{
	unsigned int bytes = 0;

	if (sound != NULL && memcmp(sound, "RIFF", 4) == 0)
		bytes = 8u + (sound[4] | sound[5] << 8 | sound[6] << 16 | (unsigned int)sound[7] << 24);

	fprintf(stderr, "PlaySound: %u bytes, flags 0x%x\n", bytes, flags);
	return 1;
}
