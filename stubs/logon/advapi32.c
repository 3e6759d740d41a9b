/* Stand-in for LogonUser in Windows' advapi32.DLL: there are no Windows accounts here, so it checks
   the password of a local account of this machine (the domain is not checked) and hands back the
   account's uid as the token, which Mono's WindowsIdentity takes as a uid. It reads /etc/shadow
   as root, even while the process impersonates an account (Mono's impersonation sets only the
   effective uid). */
#include <crypt.h>
#include <pwd.h>
#include <shadow.h>
#include <stdint.h>
#include <string.h>
#include <unistd.h>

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
