/*
 * Stand-in for the four kernel32.dll console calls of TalraTor.OpresteCuCtrlC, which Mono does not
 * have. Loaded with LD_PRELOAD, where Mono finds them. A console becomes the process kept by
 * AttachConsole, and CTRL+C becomes SIGINT.
 */
#include <signal.h>
#include <stddef.h>
#include <sys/types.h>

static pid_t atasat;
static struct sigaction anterior;

int AttachConsole(unsigned int pid)
{
    if (atasat || kill((pid_t)pid, 0) != 0)
        return 0;
    atasat = (pid_t)pid;
    return 1;
}

int FreeConsole(void)
{
    atasat = 0;
    return 1;
}

/* Only the NULL handler is supported: add = 1 ignores CTRL+C in this process, add = 0 takes it back. */
int SetConsoleCtrlHandler(void *handler, int add)
{
    struct sigaction ignorat = {0};
    if (handler)
        return 0;
    ignorat.sa_handler = SIG_IGN;
    if (add)
        return sigaction(SIGINT, &ignorat, &anterior) == 0;
    return sigaction(SIGINT, &anterior, NULL) == 0;
}

/* CTRL_C_EVENT (0) for group 0 goes to the attached process. */
int GenerateConsoleCtrlEvent(unsigned int event, unsigned int group)
{
    if (event != 0 || group != 0 || !atasat)
        return 0;
    return kill(atasat, SIGINT) == 0;
}
