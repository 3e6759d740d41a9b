/* Stand-in for LogonUser in Windows' advapi32.DLL: there are no Windows accounts here, so it checks
   the password of a local account of this machine (the domain is not checked) and hands back the
   account's uid as the token, which Mono's WindowsIdentity takes as a uid. It reads /etc/shadow
   as root, even while the process impersonates an account (Mono's impersonation sets only the
   effective uid). Preloaded into the host, it also stands in for Windows' impersonation on one
   thread and for its file rights when a file is replaced (below). */
#define _GNU_SOURCE
#include <crypt.h>
#include <errno.h>
#include <fcntl.h>
#include <pwd.h>
#include <shadow.h>
#include <stdint.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/syscall.h>
#include <unistd.h>

/* Windows impersonates one thread; glibc's seteuid changes every thread of the process. Loaded
   into the host with LD_PRELOAD, these make Mono's impersonation (seteuid, setresuid) act on the
   calling thread alone, as the kernel allows. */
int seteuid(uid_t euid)
{
    return syscall(SYS_setresuid, -1, euid, -1);
}

int setresuid(uid_t ruid, uid_t euid, uid_t suid)
{
    return syscall(SYS_setresuid, ruid, euid, suid);
}

/* Windows lets an account that may write a file set its attributes and times too; Linux lets only
   the file's owner. Copying over a file that the impersonated account may write but does not own
   (Mono sets the source's mode and times on it) keeps the file's permissions, which stand for its
   ACL on Windows, and sets its times as root. */
static int open_for_writing(int fd)
{
    int flags = fcntl(fd, F_GETFL);
    return flags != -1 && (flags & O_ACCMODE) != O_RDONLY;
}

int fchmod(int fd, mode_t mode)
{
    int result = syscall(SYS_fchmod, fd, mode);
    return result != 0 && errno == EPERM && open_for_writing(fd) ? 0 : result;
}

int futimens(int fd, const struct timespec times[2])
{
    uid_t impersonated = geteuid();
    int result = syscall(SYS_utimensat, fd, NULL, times, 0);
    if (result != 0 && errno == EPERM && open_for_writing(fd) && seteuid(0) == 0) {
        result = syscall(SYS_utimensat, fd, NULL, times, 0);
        seteuid(impersonated);
    }
    return result;
}

int LogonUser(const char *user, const char *domain, const char *password, int type, int provider, intptr_t *token)
{
    uid_t impersonated = geteuid();
    struct passwd *pw;
    struct spwd *sp;
    const char *hash;
    int ok;

    (void)domain; (void)type; (void)provider;
    if (user == NULL || password == NULL || seteuid(0) != 0)
        return 0;
    pw = getpwnam(user);
    sp = getspnam(user);
    hash = sp ? crypt(password, sp->sp_pwdp) : NULL;
    ok = pw != NULL && hash != NULL && strcmp(hash, sp->sp_pwdp) == 0;
    if (ok)
        *token = (intptr_t)pw->pw_uid;
    seteuid(impersonated);
    return ok;
}
