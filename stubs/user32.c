/* Stand-in for user32.dll's ExitWindowsEx, built as libuser32.so for Mono (which loads it for
 * "user32.dll" when this folder is on LD_LIBRARY_PATH). It powers nothing off: it records each
 * call with its flags and reason, as a line on standard output and a line appended to the file
 * named by USER32_STUB_LOG (ExitWindowsEx.log in the working folder when unset), and returns
 * nonzero as the real call does on success. */
#include <stdio.h>
#include <stdlib.h>

int ExitWindowsEx(unsigned int uFlags, unsigned int dwReason)
{
    const char *path = getenv("USER32_STUB_LOG");
    FILE *log = fopen(path ? path : "ExitWindowsEx.log", "a");
    printf("ExitWindowsEx uFlags=%u dwReason=%u\n", uFlags, dwReason);
    fflush(stdout);
    if (log) {
        fprintf(log, "ExitWindowsEx uFlags=%u dwReason=%u\n", uFlags, dwReason);
        fclose(log);
    }
    return 1;
}
