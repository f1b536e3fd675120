/* Stand-in for ShellExecuteA of shell32.dll (a Windows DLL, not to be had here), for TorteRio
   under Mono: the dllmap in TorteRio.exe.config sends "shell32.dll" to this library. It hands the
   file to the desktop's opener (xdg-open) and answers as ShellExecute does: more than 32 when the
   opener took the file, 2 when the file is missing, 31 when no opener could take it. */
#include <sys/types.h>
#include <sys/wait.h>
#include <unistd.h>

int ShellExecuteA(int hwnd, const char *operation, const char *file, const char *parameters,
                  const char *directory, int showCmd)
{
    int status;
    pid_t pid;

    if (access(file, R_OK) != 0)
        return 2;
    pid = fork();
    if (pid < 0)
        return 31;
    if (pid == 0) {
        execlp("xdg-open", "xdg-open", file, (char *)0);
        _exit(127);
    }
    if (waitpid(pid, &status, 0) < 0 || !WIFEXITED(status) || WEXITSTATUS(status) != 0)
        return 31;
    return 42;
}
