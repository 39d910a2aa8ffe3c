/* Stand-in for shell32.dll's ShellExecuteA, as the add-in declares it (built as libshell32.so):
   hands the file or address to xdg-open, found on PATH, and waits for it. Like ShellExecute it
   answers above 32 when the file was opened, and 32 or below when it was not. */
#include <spawn.h>
#include <stddef.h>
#include <sys/wait.h>

extern char **environ;

int ShellExecuteA(int hwnd, const char *operation, const char *file, const char *parameters, const char *directory, int show)
{
    char *argv[] = {"xdg-open", (char *)file, NULL};
    pid_t pid;
    int status;
    if (file == NULL || posix_spawnp(&pid, "xdg-open", NULL, NULL, argv, environ) != 0)
        return 2; /* ERROR_FILE_NOT_FOUND */
    if (waitpid(pid, &status, 0) < 0 || !WIFEXITED(status) || WEXITSTATUS(status) != 0)
        return 31; /* SE_ERR_NOASSOC */
    return 42;
}
