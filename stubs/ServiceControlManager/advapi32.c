/* Stand-in for the advapi32.dll calls the FTP utility's settings dialog makes on the Windows
 * service control manager and the local security policy, which are not on this machine. It keeps
 * the state of the one service it knows, "Remark FTP Utility", in the state file that
 * ServiceController.vb names in REMARK_SERVICE_STATE (Status, StartType, Account and Rights
 * lines): ChangeServiceConfigA sets the start type and the log-on account, QueryServiceConfigW
 * reads them back, LookupAccountName finds local user accounts (their domain is the host name)
 * and LsaAddAccountRights records a right granted to an account. Handles are small constants. */
#include <ctype.h>
#include <errno.h>
#include <pwd.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define SERVICE_NAME "Remark FTP Utility"
enum { SCM_HANDLE = 1, LOCK_HANDLE = 2, SERVICE_HANDLE = 3, POLICY_HANDLE = 4 };

typedef struct { char status[16], start[16], account[256], rights[1024]; } state_t;

static const char *state_file(void) { return getenv("REMARK_SERVICE_STATE"); }

static void read_state(state_t *s) {
    char line[1400];
    strcpy(s->status, "1"); strcpy(s->start, "3"); strcpy(s->account, "LocalSystem"); s->rights[0] = 0;
    FILE *f = state_file() ? fopen(state_file(), "r") : NULL;
    if (!f) return;
    while (fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = 0;
        char *v = strchr(line, '=');
        if (!v) continue;
        *v++ = 0;
        if (!strcmp(line, "Status")) snprintf(s->status, sizeof s->status, "%s", v);
        else if (!strcmp(line, "StartType")) snprintf(s->start, sizeof s->start, "%s", v);
        else if (!strcmp(line, "Account")) snprintf(s->account, sizeof s->account, "%s", v);
        else if (!strcmp(line, "Rights")) snprintf(s->rights, sizeof s->rights, "%s", v);
    }
    fclose(f);
}

static int write_state(const state_t *s) {
    FILE *f = state_file() ? fopen(state_file(), "w") : NULL;
    if (!f) { errno = 5; return 0; } /* ERROR_ACCESS_DENIED */
    fprintf(f, "Status=%s\nStartType=%s\nAccount=%s\nRights=%s\n", s->status, s->start, s->account, s->rights);
    fclose(f);
    return 1;
}

int OpenSCManager(const char *machine, const char *database, int access) { return SCM_HANDLE; }
int LockServiceDatabase(int scm) { return scm == SCM_HANDLE ? LOCK_HANDLE : 0; }
int UnlockServiceDatabase(int lock) { return lock == LOCK_HANDLE; }
int CloseServiceHandle(int handle) { return handle == SCM_HANDLE || handle == SERVICE_HANDLE; }

int OpenService(int scm, const char *name, int access) {
    if (scm == SCM_HANDLE && name && !strcasecmp(name, SERVICE_NAME)) return SERVICE_HANDLE;
    errno = 1060; /* ERROR_SERVICE_DOES_NOT_EXIST */
    return 0;
}

/* Only the start type and the account are kept; -1 (no change) and NULL leave a value as it is. */
int ChangeServiceConfigA(int service, int type, int start, int error_control, const char *binary,
                         const char *group, int tag, const char *dependencies, const char *account,
                         const char *password, const char *display) {
    state_t s;
    if (service != SERVICE_HANDLE) { errno = 6; return 0; } /* ERROR_INVALID_HANDLE */
    if (start != -1 && (start < 2 || start > 4)) { errno = 87; return 0; } /* ERROR_INVALID_PARAMETER */
    read_state(&s);
    if (start != -1) snprintf(s.start, sizeof s.start, "%d", start);
    if (account) snprintf(s.account, sizeof s.account, "%s", account);
    return write_state(&s);
}

/* QUERY_SERVICE_CONFIGW, with the account name as the only string, stored after the structure. */
typedef struct {
    uint32_t type, start, error_control;
    uint16_t *binary, *group;
    uint32_t tag;
    uint16_t *dependencies, *account, *display;
} query_config_t;

int QueryServiceConfigW(intptr_t service, void *buffer, int size, int *needed) {
    state_t s;
    if (service != SERVICE_HANDLE) { errno = 6; return 0; }
    read_state(&s);
    size_t len = strlen(s.account);
    *needed = (int)(sizeof(query_config_t) + (len + 1) * 2);
    if (!buffer || size < *needed) { errno = 122; return 0; } /* ERROR_INSUFFICIENT_BUFFER */
    query_config_t *q = buffer;
    memset(q, 0, sizeof *q);
    q->type = 0x10;
    q->start = (uint32_t)atoi(s.start);
    q->error_control = 1;
    q->account = (uint16_t *)(q + 1);
    for (size_t i = 0; i <= len; i++) q->account[i] = (unsigned char)s.account[i];
    return 1;
}

/* A local account's SID here is its user id after a marker. */
int LookupAccountName(const char *system, const char *account, void *sid, int *sid_size,
                      char *domain, int *domain_size, int *use) {
    char host[256];
    const char *name = account ? strrchr(account, '\\') : NULL;
    name = name ? name + 1 : account;
    struct passwd *pw = name ? getpwnam(name) : NULL;
    if (!pw) { errno = 1332; return 0; } /* ERROR_NONE_MAPPED */
    if (gethostname(host, sizeof host)) strcpy(host, "LOCALHOST");
    for (char *c = host; *c; c++) *c = (char)toupper((unsigned char)*c);
    host[strcspn(host, ".")] = 0;
    int need_domain = (int)strlen(host) + 1;
    if (!sid || *sid_size < 8 || *domain_size < need_domain) {
        *sid_size = 8; *domain_size = need_domain; errno = 122;
        return 0;
    }
    ((uint32_t *)sid)[0] = 0x53494431; /* "SID1" */
    ((uint32_t *)sid)[1] = (uint32_t)pw->pw_uid;
    strcpy(domain, host);
    *domain_size = need_domain - 1;
    *use = 1; /* SidTypeUser */
    return 1;
}

int IsValidSid(void *sid) { return sid && ((uint32_t *)sid)[0] == 0x53494431; }
void FreeSid(void *sid) { }

typedef struct { uint16_t length, maximum_length; uint16_t *buffer; } lsa_string_t;

uint32_t LsaOpenPolicy(void *system, void *attributes, int access, intptr_t *policy) {
    *policy = POLICY_HANDLE;
    return 0;
}

/* Each right is recorded as "user:right" in the Rights line. */
uint32_t LsaAddAccountRights(intptr_t policy, void *sid, lsa_string_t *rights, uint32_t count) {
    state_t s;
    if (policy != POLICY_HANDLE) return 0xC0000008; /* STATUS_INVALID_HANDLE */
    if (!IsValidSid(sid)) return 0xC0000078;        /* STATUS_INVALID_SID */
    struct passwd *pw = getpwuid(((uint32_t *)sid)[1]);
    if (!pw) return 0xC0000073;                     /* STATUS_NONE_MAPPED */
    read_state(&s);
    for (int64_t r = 0; r < count; r++) {
        char right[128], entry[400];
        size_t n = rights[r].length / 2;
        if (n >= sizeof right) n = sizeof right - 1;
        for (size_t i = 0; i < n; i++) right[i] = (char)rights[r].buffer[i];
        right[n] = 0;
        snprintf(entry, sizeof entry, "%s:%s", pw->pw_name, right);
        if (strstr(s.rights, entry)) continue;
        if (s.rights[0]) strncat(s.rights, ",", sizeof s.rights - strlen(s.rights) - 1);
        strncat(s.rights, entry, sizeof s.rights - strlen(s.rights) - 1);
    }
    return write_state(&s) ? 0 : 0xC0000022; /* STATUS_ACCESS_DENIED */
}

int64_t LsaClose(intptr_t policy) { return 0; }
