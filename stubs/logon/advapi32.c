/* Stand-in for LogonUser in Windows' advapi32.DLL: there are no Windows accounts here, so it checks
   the password of a local account of this machine (the domain is not checked) and hands back the
   account's uid as the token, which Mono's WindowsIdentity takes as a uid. It reads /etc/shadow
   as root, even while the process impersonates an account (Mono's impersonation sets only the
   effective uid). */
#define _GNU_SOURCE
#include <crypt.h>
#include <pwd.h>
#include <shadow.h>
#include <stdint.h>
#include <string.h>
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
