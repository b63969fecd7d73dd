/* Stand-in for the device's system library coredll.dll: only CreateProcess, which the help
 * menus call. It starts the named program, looked up on PATH, with the command line as its one
 * argument, and returns nonzero on success and 0 on failure, as the device does. */
#include <spawn.h>
#include <stdint.h>

extern char **environ;

typedef struct { intptr_t hProcess, hThread, ProcessID, ThreadID; } ProcessInfo;

int CreateProcess(const char *imageName, const char *cmdLine, void *processAttributes,
                  void *threadAttributes, int inheritHandles, int creationFlags, void *environment,
                  void *currentDir, unsigned char *startupInfo, ProcessInfo *pi)
{
    char *argv[] = { (char *)imageName, (char *)cmdLine, 0 };
    pid_t pid;
    if (posix_spawnp(&pid, imageName, 0, 0, argv, environ) != 0)
        return 0;
    if (pi) {
        pi->hProcess = pi->ProcessID = pid;
        pi->hThread = pi->ThreadID = 0;
    }
    return 1;
}
