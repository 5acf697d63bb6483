/*
 * STAND-IN for LogonUser of the Windows advapi32.dll, which these machines lack. Mono maps
 * advapi32.dll to this library (dllmap in MelsaRio.exe.config). It logs nobody on: it answers
 * true when "DOMAIN\user:password" is a line of the accounts file named by the environment
 * variable MELSARIO_ACCOUNTS (domain and user compared without case), and false otherwise.
 */
#include <stdio.h>
#include <string.h>
#include <strings.h>
#include <stdlib.h>
#include <stdint.h>

int LogonUser(const char *user, const char *domain, const char *password,
              int logonType, int logonProvider, intptr_t *token)
{
    const char *path = getenv("MELSARIO_ACCOUNTS");
    char line[1024];
    int found = 0;
    FILE *f;
    (void)logonType; (void)logonProvider;
    if (token) *token = 0;
    if (!path || !user || !domain || !(f = fopen(path, "r"))) return 0;
    while (!found && fgets(line, sizeof line, f)) {
        char *sep = strchr(line, '\\'), *colon;
        line[strcspn(line, "\r\n")] = 0;
        if (!sep || !(colon = strchr(sep, ':'))) continue;
        *sep = 0; *colon = 0;
        found = strcasecmp(line, domain) == 0 && strcasecmp(sep + 1, user) == 0
                && strcmp(colon + 1, password ? password : "") == 0;
    }
    fclose(f);
    if (found && token) *token = 1;
    return found;
}

int LogonUserA(const char *u, const char *d, const char *p, int t, int v, intptr_t *h) { return LogonUser(u, d, p, t, v, h); }
