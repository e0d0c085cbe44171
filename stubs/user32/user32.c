/* Stand-in for the speaker behind user32.dll's MessageBeep: rings the terminal bell.
   Built at build time into libuser32.so and mapped with a <dllmap> in the program's .exe.config. */
#include <stdio.h>

int MessageBeep(unsigned int type)
{
	(void) type;
	fputc('\a', stderr);
	fflush(stderr);
	return 1;
}
