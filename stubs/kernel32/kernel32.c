/*
 * Stand-in for the three kernel32.dll console functions that CloseConsole calls; Windows DLLs are
 * not to be had here. There are no consoles: the console of a process stands for the process that
 * owns it. AttachConsole(pid) fails for a process that does not exist and otherwise remembers it,
 * FreeConsole forgets it, and GenerateConsoleCtrlEvent(CTRL_C, ...) sends SIGINT to the attached
 * process. Each Windows BOOL is a C int. Loaded with LD_PRELOAD, where Mono's in-process lookup of
 * kernel32.dll finds these three.
 */
#include <signal.h>
#include <sys/types.h>

#define CTRL_C_EVENT 0

static pid_t attached_process = 0;

int FreeConsole(void)
{
    attached_process = 0;
    return 1;
}

int AttachConsole(unsigned int process_id)
{
    if (kill((pid_t)process_id, 0) != 0)
        return 0;
    attached_process = (pid_t)process_id;
    return 1;
}

int GenerateConsoleCtrlEvent(unsigned int ctrl_event, unsigned int process_group_id)
{
    (void)process_group_id;
    if (attached_process == 0 || ctrl_event != CTRL_C_EVENT)
        return 0;
    return kill(attached_process, SIGINT) == 0;
}
