/*
 * Stand-in for the one Windows shell32.dll function the setup launcher (064 EvleNo) calls, which Mono
 * can't reach: ShellExecuteA, asked to open a setup or a help document. The file (a Windows path:
 * backslashes become slashes) is started in a process of its own that outlives the caller: an
 * executable file runs with the parameters, any other file opens with this machine's opener for its
 * kind (run-mailcap's "see"). The operation is taken as "open" and the show command is not used.
 * Answers as Windows does: above 32 when started, 2 when the file is missing, 31 when no opener
 * exists for its kind. Not Microsoft's code.
 */
#include <fcntl.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/wait.h>
#include <unistd.h>

#define STARTED 42
#define ERROR_FILE_NOT_FOUND 2
#define SE_ERR_NOASSOC 31

static char *unix_path(const char *path)
{
    char *copy = strdup(path ? path : "");
    for (char *c = copy; *c; c++)
        if (*c == '\\') *c = '/';
    return copy;
}

/* Runs argv with its output dropped and answers its exit status. */
static int run_and_wait(char *const argv[])
{
    int status = -1;
    pid_t pid = fork();
    if (pid == 0) {
        int null = open("/dev/null", O_WRONLY);
        dup2(null, 1);
        dup2(null, 2);
        execvp(argv[0], argv);
        _exit(127);
    }
    if (pid < 0 || waitpid(pid, &status, 0) < 0 || !WIFEXITED(status)) return -1;
    return WEXITSTATUS(status);
}

/* Starts argv in a session of its own, in dir when one is given, and does not wait for it. */
static void start(char *const argv[], const char *dir)
{
    pid_t pid = fork();
    if (pid == 0) {
        setsid();
        if (fork() == 0) {
            if (*dir && chdir(dir) != 0) _exit(127);
            execvp(argv[0], argv);
        }
        _exit(0);
    }
    if (pid > 0) waitpid(pid, NULL, 0);
}

int ShellExecuteA(int hwnd, const char *operation, const char *file, const char *parameters, const char *directory, int show)
{
    char *path = unix_path(file), *dir = unix_path(directory);
    struct stat st;
    int result = STARTED;
    if (stat(path, &st) != 0) {
        result = ERROR_FILE_NOT_FOUND;
    } else if (S_ISREG(st.st_mode) && access(path, X_OK) == 0) {
        char *run[] = { "/bin/sh", "-c", "exec \"$0\" $1", path, (char *)(parameters ? parameters : ""), NULL };
        start(run, dir);
    } else {
        char *check[] = { "see", "--norun", path, NULL };
        char *view[] = { "see", path, NULL };
        if (run_and_wait(check) == 0) start(view, dir);
        else result = SE_ERR_NOASSOC;
    }
    free(path);
    free(dir);
    return result;
}
