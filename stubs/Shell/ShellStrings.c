/* Stand-in for the Windows kernel32 and user32 calls that read shell32.dll's verb strings:
   LoadLibraryA, FreeLibrary and LoadStringA. Built into both libkernel32.so and libuser32.so. */
#include <string.h>
#include <strings.h>

static const struct { unsigned id; const char *text; } verbs[] = {
    {5386, "Pin to taskbar"}, {5387, "Unpin from taskbar"}, {51201, "Pin to Start"}};

/* The handle that LoadLibraryA gives for shell32.dll: a fixed value, since each of the two
   libraries has its own copy of this code. */
#define SHELL32 ((void *)0x5e11)

void *LoadLibraryA(const char *name) {
    size_t length = strlen(name);
    return length >= 11 && strcasecmp(name + length - 11, "shell32.dll") == 0 ? SHELL32 : 0;
}

int FreeLibrary(void *module) { return module == SHELL32; }

int LoadStringA(void *module, unsigned id, char *buffer, int size) {
    if (module != SHELL32 || size <= 0) return 0;
    for (size_t i = 0; i < sizeof verbs / sizeof verbs[0]; i++)
        if (verbs[i].id == id) {
            strncpy(buffer, verbs[i].text, size - 1);
            buffer[size - 1] = 0;
            return (int)strlen(buffer);
        }
    return 0;
}
