/* Stand-in for LogonUser in Windows' advapi32.DLL: there are no Windows accounts here, so it checks
   the password of a local account of this machine (the domain is not checked) and hands back the
   account's uid as the token, which Mono's WindowsIdentity takes as a uid. Needs root to read
   /etc/shadow. */
#include <crypt.h>
#include <pwd.h>
#include <shadow.h>
#include <stdint.h>
#include <string.h>

int LogonUser(const char *user, const char *domain, const char *password, int type, int provider, intptr_t *token)
{
    struct passwd *pw = user ? getpwnam(user) : NULL;
    struct spwd *sp = user ? getspnam(user) : NULL;
    const char *hash;

    (void)domain; (void)type; (void)provider;
    if (pw == NULL || sp == NULL || password == NULL)
        return 0;
    hash = crypt(password, sp->sp_pwdp);
    if (hash == NULL || strcmp(hash, sp->sp_pwdp) != 0)
        return 0;
    *token = (intptr_t)pw->pw_uid;
    return 1;
}
