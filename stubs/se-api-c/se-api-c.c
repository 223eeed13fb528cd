/*
 * Stand-in for se-api-c.dll, the driver library of the TSE (the German fiscal signing device),
 * as FenlaVex's TSE/Native.vb calls it: only the entry points that TSEFunction reaches.
 * Built with gcc to libse-api-c.so and mapped for Mono by FenlaVex.dll.config.
 *
 * The "device" is a folder (the path given to se_openDirect). It keeps there:
 *   se-state.txt  PINs/PUKs, retries, counters, key, mapped clients, open transactions
 *   se-log.txt    one line per signed log message (start and finish of each transaction)
 * The key serial is the SHA-256 of a generated public key; signatures are computed from
 * the signed data (a keyed SHA-256 over counter, time, client, transaction and process data).
 */
#include <stddef.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <sys/stat.h>

/* SeReturnCode values of Native.vb */
enum {
    OK = 0, ErrorMissingParameter = 4096, ErrorFileNotFound = 4099, ErrorSECommunicationFailed = 4100,
    ErrorIO = 4105, ErrorAuthenticationFailed = 8192, ErrorUnblockFailed = 8193,
    ErrorUpdateTimeFailed = 12290, ErrorIdNotFound = 12292, ErrorNoSuchKey = 12293,
    ErrorERSalreadyMapped = 12294, ErrorNoDataAvailable = 12298, ErrorNoTransaction = 12308,
    ErrorSeApiNotInitialized = 12309, ErrorTimeNotSet = 12312, ErrorUserNotAuthenticated = 12316
};
enum { lcsNotInitialized = 1, lcsNoTime = 2, lcsActive = 3 };
enum { authOk = 0, authFailed = 1, authPinIsBlocked = 2, authUnknownUserId = 3 };
enum { unblockOk = 0, unblockFailed = 1, unblockUnknownUserId = 3 };

/* ---------------- SHA-256 ---------------- */
typedef struct { uint32_t h[8]; uint8_t buf[64]; uint64_t len; } sha256;
static const uint32_t K[64] = {
    0x428a2f98,0x71374491,0xb5c0fbcf,0xe9b5dba5,0x3956c25b,0x59f111f1,0x923f82a4,0xab1c5ed5,
    0xd807aa98,0x12835b01,0x243185be,0x550c7dc3,0x72be5d74,0x80deb1fe,0x9bdc06a7,0xc19bf174,
    0xe49b69c1,0xefbe4786,0x0fc19dc6,0x240ca1cc,0x2de92c6f,0x4a7484aa,0x5cb0a9dc,0x76f988da,
    0x983e5152,0xa831c66d,0xb00327c8,0xbf597fc7,0xc6e00bf3,0xd5a79147,0x06ca6351,0x14292967,
    0x27b70a85,0x2e1b2138,0x4d2c6dfc,0x53380d13,0x650a7354,0x766a0abb,0x81c2c92e,0x92722c85,
    0xa2bfe8a1,0xa81a664b,0xc24b8b70,0xc76c51a3,0xd192e819,0xd6990624,0xf40e3585,0x106aa070,
    0x19a4c116,0x1e376c08,0x2748774c,0x34b0bcb5,0x391c0cb3,0x4ed8aa4a,0x5b9cca4f,0x682e6ff3,
    0x748f82ee,0x78a5636f,0x84c87814,0x8cc70208,0x90befffa,0xa4506ceb,0xbef9a3f7,0xc67178f2};
#define ROR(x,n) (((x) >> (n)) | ((x) << (32 - (n))))
static void sha_block(sha256 *s, const uint8_t *p) {
    uint32_t w[64], a[8];
    for (int i = 0; i < 16; i++) w[i] = (uint32_t)p[4*i] << 24 | p[4*i+1] << 16 | p[4*i+2] << 8 | p[4*i+3];
    for (int i = 16; i < 64; i++)
        w[i] = w[i-16] + (ROR(w[i-15],7) ^ ROR(w[i-15],18) ^ (w[i-15] >> 3)) + w[i-7]
             + (ROR(w[i-2],17) ^ ROR(w[i-2],19) ^ (w[i-2] >> 10));
    memcpy(a, s->h, sizeof a);
    for (int i = 0; i < 64; i++) {
        uint32_t t1 = a[7] + (ROR(a[4],6) ^ ROR(a[4],11) ^ ROR(a[4],25)) + ((a[4] & a[5]) ^ (~a[4] & a[6])) + K[i] + w[i];
        uint32_t t2 = (ROR(a[0],2) ^ ROR(a[0],13) ^ ROR(a[0],22)) + ((a[0] & a[1]) ^ (a[0] & a[2]) ^ (a[1] & a[2]));
        memmove(a + 1, a, 7 * sizeof(uint32_t));
        a[4] += t1; a[0] = t1 + t2;
    }
    for (int i = 0; i < 8; i++) s->h[i] += a[i];
}
static void sha_init(sha256 *s) {
    static const uint32_t h0[8] = {0x6a09e667,0xbb67ae85,0x3c6ef372,0xa54ff53a,0x510e527f,0x9b05688c,0x1f83d9ab,0x5be0cd19};
    memcpy(s->h, h0, sizeof h0); s->len = 0;
}
static void sha_add(sha256 *s, const void *data, size_t n) {
    const uint8_t *p = data;
    while (n--) { s->buf[s->len++ % 64] = *p++; if (s->len % 64 == 0) sha_block(s, s->buf); }
}
static void sha_done(sha256 *s, uint8_t out[32]) {
    uint64_t bits = s->len * 8; uint8_t pad = 0x80, z = 0;
    sha_add(s, &pad, 1);
    while (s->len % 64 != 56) sha_add(s, &z, 1);
    for (int i = 7; i >= 0; i--) { uint8_t b = (uint8_t)(bits >> (8 * i)); sha_add(s, &b, 1); }
    for (int i = 0; i < 32; i++) out[i] = (uint8_t)(s->h[i / 4] >> (24 - 8 * (i % 4)));
}

/* ---------------- device state ---------------- */
#define MAXV 64
typedef struct { uint8_t v[MAXV]; int n; } bytes;
static struct {
    int open; char dir[1024];
    int pinState;                    /* SePinStateFlags: bits of PINs/PUKs still in transport state */
    bytes adminPin, adminPuk, timePin, timePuk;
    int adminRetries, timeRetries;
    int initialized;
    uint32_t txCounter, sigCounter;
    uint8_t secret[32], pubKey[65], serial[32];
    int64_t created;
    char clients[1024];              /* mapped client IDs, separated by ';' */
    char openTx[4096];               /* open transaction numbers, separated by ';' */
    /* in memory only: who is logged in, and the clock set by se_updateTime */
    int adminIn, timeAdminIn, timeSet; int64_t timeOffset;
} D;

static void hex(FILE *f, const uint8_t *p, int n) { for (int i = 0; i < n; i++) fprintf(f, "%02X", p[i]); }
static int unhex(const char *s, uint8_t *out, int max) {
    int n = 0; unsigned b;
    while (n < max && sscanf(s + 2 * n, "%2x", &b) == 1) out[n++] = (uint8_t)b;
    return n;
}
static void path(char *out, const char *name) { snprintf(out, 1100, "%s/%s", D.dir, name); }

static void save(void) {
    char p[1100]; path(p, "se-state.txt");
    FILE *f = fopen(p, "w"); if (!f) return;
    fprintf(f, "pinState=%d\nadminPin=", D.pinState); hex(f, D.adminPin.v, D.adminPin.n);
    fprintf(f, "\nadminPuk="); hex(f, D.adminPuk.v, D.adminPuk.n);
    fprintf(f, "\ntimeAdminPin="); hex(f, D.timePin.v, D.timePin.n);
    fprintf(f, "\ntimeAdminPuk="); hex(f, D.timePuk.v, D.timePuk.n);
    fprintf(f, "\nadminRetries=%d\ntimeAdminRetries=%d\ninitialized=%d\ntxCounter=%u\nsigCounter=%u\nsecret=",
            D.adminRetries, D.timeRetries, D.initialized, D.txCounter, D.sigCounter);
    hex(f, D.secret, 32); fprintf(f, "\npublicKey="); hex(f, D.pubKey, 65);
    fprintf(f, "\ncreated=%lld\nclients=%s\nopenTransactions=%s\n", (long long)D.created, D.clients, D.openTx);
    fclose(f);
}

static void load_bytes(const char *v, bytes *b) { b->n = unhex(v, b->v, MAXV); }
static int load(void) {
    char p[1100], line[5000]; path(p, "se-state.txt");
    FILE *f = fopen(p, "r"); if (!f) return 0;
    while (fgets(line, sizeof line, f)) {
        char *v = strchr(line, '='); if (!v) continue;
        *v++ = 0; v[strcspn(v, "\r\n")] = 0;
        if (!strcmp(line, "pinState")) D.pinState = atoi(v);
        else if (!strcmp(line, "adminPin")) load_bytes(v, &D.adminPin);
        else if (!strcmp(line, "adminPuk")) load_bytes(v, &D.adminPuk);
        else if (!strcmp(line, "timeAdminPin")) load_bytes(v, &D.timePin);
        else if (!strcmp(line, "timeAdminPuk")) load_bytes(v, &D.timePuk);
        else if (!strcmp(line, "adminRetries")) D.adminRetries = atoi(v);
        else if (!strcmp(line, "timeAdminRetries")) D.timeRetries = atoi(v);
        else if (!strcmp(line, "initialized")) D.initialized = atoi(v);
        else if (!strcmp(line, "txCounter")) D.txCounter = (uint32_t)strtoul(v, 0, 10);
        else if (!strcmp(line, "sigCounter")) D.sigCounter = (uint32_t)strtoul(v, 0, 10);
        else if (!strcmp(line, "secret")) unhex(v, D.secret, 32);
        else if (!strcmp(line, "publicKey")) unhex(v, D.pubKey, 65);
        else if (!strcmp(line, "created")) D.created = atoll(v);
        else if (!strcmp(line, "clients")) snprintf(D.clients, sizeof D.clients, "%s", v);
        else if (!strcmp(line, "openTransactions")) snprintf(D.openTx, sizeof D.openTx, "%s", v);
    }
    fclose(f);
    return 1;
}

static void random_bytes(uint8_t *p, int n) {
    FILE *f = fopen("/dev/urandom", "rb");
    if (!f || fread(p, 1, n, f) != (size_t)n) for (int i = 0; i < n; i++) p[i] = (uint8_t)rand();
    if (f) fclose(f);
}

/* a fresh device: all PINs and PUKs in transport state, a new key pair */
static void fresh(void) {
    memset(&D.pinState, 0, sizeof D - offsetof(__typeof__(D), pinState));
    D.pinState = 15; D.adminRetries = D.timeRetries = 3;
    random_bytes(D.secret, 32);
    sha256 s; sha_init(&s); sha_add(&s, "public", 6); sha_add(&s, D.secret, 32); sha_done(&s, D.pubKey + 1);
    sha_init(&s); sha_add(&s, D.pubKey + 1, 32); sha_add(&s, D.secret, 32); sha_done(&s, D.pubKey + 33);
    D.pubKey[0] = 0x04;
    D.created = time(NULL);
    save();
}

static void derive_serial(void) { sha256 s; sha_init(&s); sha_add(&s, D.pubKey, 65); sha_done(&s, D.serial); }
static int64_t now_device(void) { return (int64_t)time(NULL) + D.timeOffset; }
static int64_t expiry(void) { return D.created + 5LL * 365 * 86400; }
static int is_key(const uint8_t *serial, int n) { return serial && n == 32 && !memcmp(serial, D.serial, 32); }
static int same(const char *a, int an, const char *b) { return an == (int)strlen(b) && !strncmp(a, b, an); }
static void *dup_mem(const void *p, int n) { void *r = malloc(n ? n : 1); memcpy(r, p, n); return r; }

static int in_list(const char *list, const char *item) {
    size_t n = strlen(item);
    for (const char *p = list; (p = strstr(p, item)); p += n)
        if ((p == list || p[-1] == ';') && (p[n] == ';' || p[n] == 0)) return 1;
    return 0;
}
static void list_remove(char *list, const char *item) {
    char out[4096] = "", *save_p, copy[4096];
    snprintf(copy, sizeof copy, "%s", list);
    for (char *t = strtok_r(copy, ";", &save_p); t; t = strtok_r(NULL, ";", &save_p))
        if (strcmp(t, item)) { if (*out) strcat(out, ";"); strcat(out, t); }
    strcpy(list, out);
}

/* ---------------- information ---------------- */
void se_free(void *p) { free(p); }

static uint8_t apiVersion[] = {2, 0, 0};
const char *se_getApiVersionString(void) { return "2.0.0"; }
uint8_t *se_getApiVersion(int *len) { *len = sizeof apiVersion; return apiVersion; }
const char *se_getImplementationVersionString(void) { return "se-api-c stand-in 1.0 (Linux)"; }
const char *se_getFirmwareId(void) { return D.open ? "STANDIN-FW-1.0" : NULL; }

/* the unique ID is the key serial; the caller does not free it */
uint8_t *se_getUniqueId(int *len) { *len = D.open ? 32 : 0; return D.serial; }

int se_getCertificationId(char **id, int *len) {
    if (!D.open) return ErrorSECommunicationFailed;
    const char *s = "STANDIN-TSE-CERT"; *len = (int)strlen(s); *id = dup_mem(s, *len); return OK;
}
int se_getLifeCycleState(int *lcs) {
    if (!D.open) return ErrorSECommunicationFailed;
    *lcs = !D.initialized ? lcsNotInitialized : D.timeSet ? lcsActive : lcsNoTime; return OK;
}
int se_getPinStatus(int *state) {
    if (!D.open) return ErrorSECommunicationFailed;
    *state = D.pinState; return OK;
}
int se_getTimeSyncInterval(uint32_t *v) { if (!D.open) return ErrorSECommunicationFailed; *v = 1800; return OK; }
int se_getTimeSyncVariant(int *v) { if (!D.open) return ErrorSECommunicationFailed; *v = 3; /* unixTime */ return OK; }
int se_getSignatureAlgorithm(uint8_t **oid, int *len) {
    static const uint8_t ecdsaPlainSha256[] = {0x06, 0x0A, 0x04, 0x00, 0x7F, 0x00, 0x07, 0x01, 0x01, 0x04, 0x01, 0x03};
    if (!D.open) return ErrorSECommunicationFailed;
    *len = sizeof ecdsaPlainSha256; *oid = dup_mem(ecdsaPlainSha256, *len); return OK;
}
int se_getTransactionCounter(uint32_t *v) { if (!D.open) return ErrorSECommunicationFailed; *v = D.txCounter; return OK; }

static long log_size(void) {
    char p[1100]; struct stat st; path(p, "se-log.txt");
    return stat(p, &st) ? 0 : (long)st.st_size;
}
#define TOTAL_MEMORY (512ULL * 1024 * 1024)
int se_getTotalLogMemory(uint64_t *v) { if (!D.open) return ErrorSECommunicationFailed; *v = TOTAL_MEMORY; return OK; }
int se_getAvailableLogMemory(uint64_t *v) {
    if (!D.open) return ErrorSECommunicationFailed;
    *v = TOTAL_MEMORY - (uint64_t)log_size();
    return OK;
}
int se_getWearIndicator(uint32_t *v) { if (!D.open) return ErrorSECommunicationFailed; *v = D.sigCounter / 10000; return OK; }

/* ---------------- session ---------------- */
int se_openDirect(const char *devicePath, int timeout) {
    struct stat st;
    (void)timeout;
    if (!devicePath || stat(devicePath, &st) || !S_ISDIR(st.st_mode)) return ErrorFileNotFound;
    memset(&D, 0, sizeof D);
    snprintf(D.dir, sizeof D.dir, "%s", devicePath);
    size_t n = strlen(D.dir);
    while (n > 1 && (D.dir[n - 1] == '/' || D.dir[n - 1] == '\\')) D.dir[--n] = 0;
    if (!load()) fresh();
    derive_serial();
    D.open = 1;
    return OK;
}
int se_close(void) {
    if (!D.open) return ErrorSECommunicationFailed;
    save(); memset(&D, 0, sizeof D);
    return OK;
}

/* ---------------- users ---------------- */
int se_initializePinValues(const uint8_t *adminPin, int adminPinLen, const uint8_t *adminPuk, int adminPukLen,
                           const uint8_t *timePin, int timePinLen, const uint8_t *timePuk, int timePukLen) {
    struct { const uint8_t *v; int n; bytes *to; int bit; } in[4] = {
        {adminPin, adminPinLen, &D.adminPin, 1}, {adminPuk, adminPukLen, &D.adminPuk, 2},
        {timePin, timePinLen, &D.timePin, 4}, {timePuk, timePukLen, &D.timePuk, 8}};
    if (!D.open) return ErrorSECommunicationFailed;
    for (int i = 0; i < 4; i++) {
        if (in[i].n <= 0 || !(D.pinState & in[i].bit)) continue;
        if (in[i].n > MAXV) return ErrorMissingParameter;
        memcpy(in[i].to->v, in[i].v, in[i].n); in[i].to->n = in[i].n;
        D.pinState &= ~in[i].bit;
    }
    save();
    return OK;
}

int se_authenticateUser(const char *user, int userLen, const uint8_t *pin, int pinLen, int *result, int16_t *retries) {
    bytes *p; int *left, *in;
    if (!D.open) return ErrorSECommunicationFailed;
    if (same(user, userLen, "Admin")) { p = &D.adminPin; left = &D.adminRetries; in = &D.adminIn; }
    else if (same(user, userLen, "TimeAdmin")) { p = &D.timePin; left = &D.timeRetries; in = &D.timeAdminIn; }
    else { *result = authUnknownUserId; *retries = 0; return ErrorAuthenticationFailed; }
    if (*left <= 0) { *result = authPinIsBlocked; *retries = 0; return ErrorAuthenticationFailed; }
    if (p->n > 0 && pinLen == p->n && !memcmp(pin, p->v, pinLen)) {
        *left = 3; *in = 1; *result = authOk;
    } else {
        (*left)--; *in = 0; *result = *left > 0 ? authFailed : authPinIsBlocked;
    }
    *retries = (int16_t)*left;
    save();
    return *result == authOk ? OK : ErrorAuthenticationFailed;
}

int se_logOut(const char *user, int userLen) {
    if (!D.open) return ErrorSECommunicationFailed;
    if (same(user, userLen, "Admin")) D.adminIn = 0;
    else if (same(user, userLen, "TimeAdmin")) D.timeAdminIn = 0;
    else return ErrorIdNotFound;
    return OK;
}

int se_unblockUser(const char *user, int userLen, const uint8_t *puk, int pukLen,
                   const uint8_t *newPin, int newPinLen, int *result) {
    bytes *k, *p; int *left;
    if (!D.open) return ErrorSECommunicationFailed;
    if (same(user, userLen, "Admin")) { k = &D.adminPuk; p = &D.adminPin; left = &D.adminRetries; }
    else if (same(user, userLen, "TimeAdmin")) { k = &D.timePuk; p = &D.timePin; left = &D.timeRetries; }
    else { *result = unblockUnknownUserId; return ErrorUnblockFailed; }
    if (k->n == 0 || pukLen != k->n || memcmp(puk, k->v, pukLen) || newPinLen <= 0 || newPinLen > MAXV) {
        *result = unblockFailed; return ErrorUnblockFailed;
    }
    memcpy(p->v, newPin, newPinLen); p->n = newPinLen; *left = 3;
    *result = unblockOk;
    save();
    return OK;
}

/* ---------------- setup ---------------- */
int se_initialize(void) {
    if (!D.open) return ErrorSECommunicationFailed;
    if (!D.adminIn) return ErrorUserNotAuthenticated;
    D.initialized = 1; save();
    return OK;
}
int se_updateTime(int64_t unixTime) {
    if (!D.open) return ErrorSECommunicationFailed;
    if (!D.adminIn && !D.timeAdminIn) return ErrorUserNotAuthenticated;
    if (!D.initialized) return ErrorSeApiNotInitialized;
    if (unixTime <= 0 || unixTime > 4102441200LL) return ErrorUpdateTimeFailed;
    D.timeOffset = unixTime - (int64_t)time(NULL); D.timeSet = 1;
    return OK;
}
int se_mapERStoKey(const char *clientId, int clientIdLen, const uint8_t *serial, int serialLen) {
    char id[256];
    if (!D.open) return ErrorSECommunicationFailed;
    if (!D.adminIn) return ErrorUserNotAuthenticated;
    if (!is_key(serial, serialLen)) return ErrorNoSuchKey;
    if (clientIdLen <= 0 || clientIdLen >= (int)sizeof id || strchr(clientId, ';')) return ErrorMissingParameter;
    memcpy(id, clientId, clientIdLen); id[clientIdLen] = 0;
    if (in_list(D.clients, id)) return ErrorERSalreadyMapped;
    if (strlen(D.clients) + clientIdLen + 2 > sizeof D.clients) return ErrorIO;
    if (*D.clients) strcat(D.clients, ";");
    strcat(D.clients, id); save();
    return OK;
}

/* DER length and a growing buffer for the exports below */
typedef struct { uint8_t *p; int n, cap; } buf;
static void put(buf *b, const void *data, int n) {
    if (b->n + n > b->cap) { b->cap = (b->n + n) * 2 + 64; b->p = realloc(b->p, b->cap); }
    memcpy(b->p + b->n, data, n); b->n += n;
}
static void der(buf *b, uint8_t tag, const void *content, int n) {
    uint8_t h[4] = {tag}; int hn = 2;
    if (n < 128) h[1] = (uint8_t)n;
    else if (n < 256) { h[1] = 0x81; h[2] = (uint8_t)n; hn = 3; }
    else { h[1] = 0x82; h[2] = (uint8_t)(n >> 8); h[3] = (uint8_t)n; hn = 4; }
    put(b, h, hn); put(b, content, n);
}

/* SEQUENCE OF SEQUENCE { UTF8String clientId, OCTET STRING serialNumberKey } */
int se_getERSMappings(uint8_t **data, int *len) {
    buf all = {0}, one, item; char copy[1024], *sp;
    if (!D.open) return ErrorSECommunicationFailed;
    snprintf(copy, sizeof copy, "%s", D.clients);
    for (char *t = strtok_r(copy, ";", &sp); t; t = strtok_r(NULL, ";", &sp)) {
        memset(&one, 0, sizeof one); memset(&item, 0, sizeof item);
        der(&one, 0x0C, t, (int)strlen(t)); der(&one, 0x04, D.serial, 32);
        der(&item, 0x30, one.p, one.n); put(&all, item.p, item.n);
        free(one.p); free(item.p);
    }
    buf out = {0}; der(&out, 0x30, all.p, all.n); free(all.p);
    *data = out.p; *len = out.n;
    return OK;
}

/* SEQUENCE OF SEQUENCE { OCTET STRING serialNumber, BOOLEAN isUsedForTransactionLogs } */
int se_exportSerialNumbers(uint8_t **data, int *len) {
    buf one = {0}, item = {0}, out = {0}; uint8_t yes = 0xFF;
    if (!D.open) return ErrorSECommunicationFailed;
    der(&one, 0x04, D.serial, 32); der(&one, 0x01, &yes, 1);
    der(&item, 0x30, one.p, one.n); der(&out, 0x30, item.p, item.n);
    free(one.p); free(item.p);
    *data = out.p; *len = out.n;
    return OK;
}
int se_getCertificateExpirationDate(const uint8_t *serial, int serialLen, int64_t *date) {
    if (!D.open) return ErrorSECommunicationFailed;
    if (!is_key(serial, serialLen)) return ErrorNoSuchKey;
    *date = expiry(); return OK;
}
int se_exportPublicKey(const uint8_t *serial, int serialLen, uint8_t **key, int *len) {
    if (!D.open) return ErrorSECommunicationFailed;
    if (!is_key(serial, serialLen)) return ErrorNoSuchKey;
    *len = 65; *key = dup_mem(D.pubKey, 65); return OK;
}

/* ---------------- tar ---------------- */
static void tar_add(buf *b, const char *name, const void *data, int n, int64_t mtime) {
    uint8_t h[512] = {0}, zero[512] = {0}; unsigned sum = 0;
    snprintf((char *)h, 100, "%s", name);
    snprintf((char *)h + 100, 8, "%07o", 0644);
    snprintf((char *)h + 108, 8, "%07o", 0);
    snprintf((char *)h + 116, 8, "%07o", 0);
    snprintf((char *)h + 124, 12, "%011o", (unsigned)n);
    snprintf((char *)h + 136, 12, "%011llo", (unsigned long long)mtime);
    memset(h + 148, ' ', 8);
    h[156] = '0';
    memcpy(h + 257, "ustar", 6); memcpy(h + 263, "00", 2);
    for (int i = 0; i < 512; i++) sum += h[i];
    snprintf((char *)h + 148, 8, "%06o", sum);
    put(b, h, 512); put(b, data, n);
    if (n % 512) put(b, zero, 512 - n % 512);
}
static void tar_end(buf *b) { uint8_t zero[1024] = {0}; put(b, zero, 1024); }

/* the certificate archive: one entry <serial hex>_X509.pem, the same bytes on every call */
int se_exportCertificates(uint8_t **certs, int *len) {
    char name[100], text[1024]; int n = 0; buf b = {0};
    if (!D.open) return ErrorSECommunicationFailed;
    if (!D.initialized) return ErrorSeApiNotInitialized;
    for (int i = 0; i < 32; i++) n += sprintf(name + n, "%02X", D.serial[i]);
    strcat(name, "_X509.pem");
    n = sprintf(text, "TSE stand-in certificate\nserialNumber: %s\nnotBefore: %lld\nnotAfter: %lld\npublicKey: ",
                name, (long long)D.created, (long long)expiry());
    for (int i = 0; i < 65; i++) n += sprintf(text + n, "%02X", D.pubKey[i]);
    n += sprintf(text + n, "\n");
    tar_add(&b, name, text, n, D.created); tar_end(&b);
    *certs = b.p; *len = b.n;
    return OK;
}

/* ---------------- transactions ---------------- */
typedef struct { uint64_t logTime; void *serial; int serialLen; uint32_t sigCounter; void *sig; int sigLen; uint32_t txNo; } txResult;

static int sign_and_log(const char *kind, const char *clientId, int clientIdLen, uint32_t txNo,
                        const uint8_t *pd, int pdLen, const char *pt, int ptLen, txResult *r) {
    uint8_t sig[64]; sha256 s; char p[1100];
    int64_t t = now_device();
    uint32_t counter = ++D.sigCounter;
    sha_init(&s); sha_add(&s, D.secret, 32); sha_add(&s, kind, strlen(kind)); sha_add(&s, &counter, 4);
    sha_add(&s, &t, 8); sha_add(&s, &txNo, 4); sha_add(&s, clientId, clientIdLen);
    if (pt && ptLen > 0) sha_add(&s, pt, ptLen);
    if (pd && pdLen > 0) sha_add(&s, pd, pdLen);
    sha_done(&s, sig);
    sha_init(&s); sha_add(&s, sig, 32); sha_add(&s, D.secret, 32); sha_done(&s, sig + 32);

    path(p, "se-log.txt");
    FILE *f = fopen(p, "a"); if (!f) return ErrorIO;
    fprintf(f, "%s|%u|%u|%lld|%.*s|", kind, txNo, counter, (long long)t, clientIdLen, clientId);
    hex(f, (const uint8_t *)pt, pt ? ptLen : 0); fputc('|', f);
    hex(f, pd, pd ? pdLen : 0); fputc('|', f);
    hex(f, sig, 64); fputc('\n', f);
    fclose(f);

    r->logTime = (uint64_t)t; r->sigCounter = counter;
    r->serial = dup_mem(D.serial, 32); r->serialLen = 32;
    r->sig = dup_mem(sig, 64); r->sigLen = 64;
    return OK;
}

static int ready_for(const char *clientId, int clientIdLen, char *id) {
    if (!D.open) return ErrorSECommunicationFailed;
    if (!D.initialized) return ErrorSeApiNotInitialized;
    if (!D.timeSet) return ErrorTimeNotSet;
    if (clientIdLen <= 0 || clientIdLen > 255) return ErrorMissingParameter;
    memcpy(id, clientId, clientIdLen); id[clientIdLen] = 0;
    return in_list(D.clients, id) ? OK : ErrorIdNotFound;
}

int se_startTransaction(const char *clientId, int clientIdLen, const uint8_t *pd, int pdLen, const char *pt, int ptLen,
                        const uint8_t *ad, int adLen, txResult *r) {
    char id[256], no[16]; int rc;
    (void)ad; (void)adLen;
    if ((rc = ready_for(clientId, clientIdLen, id))) return rc;
    if (strlen(D.openTx) + 12 > sizeof D.openTx) return ErrorIO;
    uint32_t txNo = D.txCounter + 1;
    if ((rc = sign_and_log("Start", clientId, clientIdLen, txNo, pd, pdLen, pt, ptLen, r))) return rc;
    D.txCounter = txNo; r->txNo = txNo;
    sprintf(no, "%u", txNo);
    if (*D.openTx) strcat(D.openTx, ";");
    strcat(D.openTx, no); save();
    return OK;
}

int se_finishTransaction(const char *clientId, int clientIdLen, uint32_t txNo, const uint8_t *pd, int pdLen,
                         const char *pt, int ptLen, const uint8_t *ad, int adLen, txResult *r) {
    char id[256], no[16]; int rc;
    (void)ad; (void)adLen;
    if ((rc = ready_for(clientId, clientIdLen, id))) return rc;
    sprintf(no, "%u", txNo);
    if (!in_list(D.openTx, no)) return ErrorNoTransaction;
    if ((rc = sign_and_log("Finish", clientId, clientIdLen, txNo, pd, pdLen, pt, ptLen, r))) return rc;
    list_remove(D.openTx, no); save();
    return OK;
}

int se_getOpenTransactions(int32_t **numbers, int *count) {
    char copy[4096], *sp; int n = 0;
    if (!D.open) return ErrorSECommunicationFailed;
    int32_t *out = malloc(sizeof(int32_t) * (strlen(D.openTx) / 2 + 1));
    snprintf(copy, sizeof copy, "%s", D.openTx);
    for (char *t = strtok_r(copy, ";", &sp); t; t = strtok_r(NULL, ";", &sp)) out[n++] = (int32_t)strtoul(t, 0, 10);
    *numbers = out; *count = n;
    return OK;
}

/* writes the logged messages in the asked range as a tar, one entry per log message */
int se_exportDataToFile(const char *clientId, int clientIdLen, uint32_t txNo, uint32_t startTx, uint32_t endTx,
                        int64_t startDate, int64_t endDate, int maxRecords, const char *fileName) {
    char p[1100], line[20000], kind[16], client[256], name[400]; unsigned no, counter; long long t;
    buf b = {0}; int count = 0;
    if (!D.open) return ErrorSECommunicationFailed;
    if (!fileName || !*fileName) return ErrorMissingParameter;
    path(p, "se-log.txt");
    FILE *f = fopen(p, "r");
    while (f && fgets(line, sizeof line, f) && (maxRecords <= 0 || count < maxRecords)) {
        if (sscanf(line, "%15[^|]|%u|%u|%lld|%255[^|]|", kind, &no, &counter, &t, client) != 5) continue;
        if (clientIdLen > 0 && !same(clientId, clientIdLen, client)) continue;
        if (txNo != 0xFFFFFFFFu ? no != txNo : (no < startTx || no > endTx)) continue;
        if (t < startDate || t > endDate) continue;
        snprintf(name, sizeof name, "Unixt_%lld_Sig-%u_Log-Tra_No-%u_%s_Client-%s.log", t, counter, no, kind, client);
        tar_add(&b, name, line, (int)strlen(line), t);
        count++;
    }
    if (f) fclose(f);
    if (count == 0) { free(b.p); return ErrorNoDataAvailable; }
    tar_end(&b);
    FILE *o = fopen(fileName, "wb");
    if (!o) { free(b.p); return ErrorIO; }
    int ok = fwrite(b.p, 1, b.n, o) == (size_t)b.n;
    fclose(o); free(b.p);
    return ok ? OK : ErrorIO;
}
