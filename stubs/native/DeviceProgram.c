/* Stand-in for the device's programs BSPUpdate.exe, EraseDataPart.exe, Softreset.exe,
   explorer.exe and UploadServer.exe: stubs/device.sh lays it out under each name. It prints
   that name and its arguments; as UploadServer.exe it keeps running until it is killed. */
#include <stdio.h>
#include <string.h>
#include <unistd.h>

int main(int argc, char **argv)
{
    const char *name = strrchr(argv[0], '/') ? strrchr(argv[0], '/') + 1 : argv[0];
    printf("%s", name);
    for (int i = 1; i < argc; i++)
        printf(" %s", argv[i]);
    printf("\n");
    fflush(stdout);
    if (strcmp(name, "UploadServer.exe") == 0)
        for (;;)
            pause();
    return 0;
}
