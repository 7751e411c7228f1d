/* Stand-in for winmm.dll's PlaySound, which Windows alone has: it plays nothing. It checks that the
   named file is a RIFF/WAVE file (1 when it is, 0 otherwise) and names the file and flags on stderr.
   Build: gcc -shared -fPIC -o stubs/libwinmm.so stubs/winmm.c; Mono finds it through LD_LIBRARY_PATH. */
#include <stdio.h>
#include <string.h>

int PlaySound(const char *name, int module, int flags)
{
    char head[12];
    FILE *file = name ? fopen(name, "rb") : NULL;
    int wave = file && fread(head, 1, 12, file) == 12
        && memcmp(head, "RIFF", 4) == 0 && memcmp(head + 8, "WAVE", 4) == 0;
    if (file)
        fclose(file);
    fprintf(stderr, "PlaySound %s flags 0x%x: %d\n", name ? name : "(null)", flags, wave);
    return wave;
}
