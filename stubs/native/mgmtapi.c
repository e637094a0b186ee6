/*
 * Stands in for mgmtapi.dll, the SNMP manager API that 026's monitor uses to read the capture
 * services of its hosts: an SNMPv1 session over UDP to the agent at the given address, GET and
 * GETNEXT requests, and object identifiers to and from their dotted text.
 *
 * The agent's UDP port is 161, as on Windows, or the one that the environment variable
 * GALTARIX_SNMP_PORT names (for an agent run by a user, which cannot take port 161).
 * A request that gets no answer within the session's time-out, tried 1 + retries times, fails
 * with SNMP_MGMTAPI_TIMEOUT (40) as the thread's last error. An identifier's text is
 * ".1.3.6..."; text without the leading dot is taken below mib-2 (1.3.6.1.2.1), as on Windows;
 * names from a MIB are not known here.
 */
#include <errno.h>
#include <netdb.h>
#include <poll.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/socket.h>
#include <time.h>
#include <unistd.h>
#include "snmp.h"

#define SNMP_MGMTAPI_TIMEOUT 40
#define PDU_RESPONSE 0xA2
#define MAX_PACKET 65507

typedef struct {
    int socket;
    char *community;
    int timeout, retries;
    int request_id;
} Session;

void *SnmpMgrOpen(const char *address, const char *community, int timeout, int retries)
{
    struct addrinfo hints = { 0 }, *found = NULL;
    const char *port = getenv("GALTARIX_SNMP_PORT");
    Session *session;
    int s;
    hints.ai_socktype = SOCK_DGRAM;
    if (address == NULL || getaddrinfo(address, port && *port ? port : "161", &hints, &found) != 0)
        return NULL;
    s = socket(found->ai_family, SOCK_DGRAM, 0);
    if (s < 0 || connect(s, found->ai_addr, found->ai_addrlen) != 0) {
        if (s >= 0)
            close(s);
        freeaddrinfo(found);
        return NULL;
    }
    freeaddrinfo(found);
    session = calloc(1, sizeof *session);
    session->socket = s;
    session->community = strdup(community ? community : "");
    session->timeout = timeout;
    session->retries = retries;
    session->request_id = (int)(time(NULL) & 0xFFFF);
    return session;
}

int SnmpMgrClose(void *handle)
{
    Session *session = handle;
    if (session == NULL)
        return 0;
    close(session->socket);
    free(session->community);
    free(session);
    return 1;
}

/* BER: a length, an integer, an object identifier, and a whole TLV around given content. */
static size_t put_length(unsigned char *p, size_t n)
{
    if (n < 0x80) { p[0] = (unsigned char)n; return 1; }
    if (n < 0x100) { p[0] = 0x81; p[1] = (unsigned char)n; return 2; }
    p[0] = 0x82; p[1] = (unsigned char)(n >> 8); p[2] = (unsigned char)n;
    return 3;
}

static size_t put_tlv(unsigned char *p, unsigned char tag, const unsigned char *content, size_t n)
{
    size_t h;
    p[0] = tag;
    h = 1 + put_length(p + 1, n);
    memmove(p + h, content, n);
    return h + n;
}

static size_t put_integer(unsigned char *p, int value)
{
    unsigned char b[4];
    int n = 4;
    b[0] = (unsigned char)(value >> 24); b[1] = (unsigned char)(value >> 16);
    b[2] = (unsigned char)(value >> 8); b[3] = (unsigned char)value;
    while (n > 1 && ((b[4 - n] == 0 && !(b[5 - n] & 0x80)) || (b[4 - n] == 0xFF && (b[5 - n] & 0x80))))
        n--;
    return put_tlv(p, ASN_INTEGER, b + 4 - n, (size_t)n);
}

static size_t put_oid(unsigned char *p, const AsnObjectIdentifier *oid)
{
    unsigned char content[1024];
    size_t n = 0;
    unsigned int i;
    for (i = 0; i < oid->idLength; i++) {
        unsigned int v = oid->ids[i];
        unsigned char tmp[5];
        int k = 0;
        if (i == 0) {
            v = v * 40 + (oid->idLength > 1 ? oid->ids[1] : 0);
            i++;
        }
        do { tmp[k++] = v & 0x7F; v >>= 7; } while (v != 0);
        while (k > 0 && n < sizeof content) {
            k--;
            content[n++] = tmp[k] | (k > 0 ? 0x80 : 0);
        }
    }
    return put_tlv(p, ASN_OBJECTIDENTIFIER, content, n);
}

/* Reads a TLV at *p (within end): its tag, content and length; moves *p past it. */
static int get_tlv(const unsigned char **p, const unsigned char *end, unsigned char *tag,
                   const unsigned char **content, size_t *n)
{
    const unsigned char *q = *p;
    size_t len;
    if (end - q < 2)
        return 0;
    *tag = *q++;
    len = *q++;
    if (len & 0x80) {
        int k = (int)(len & 0x7F);
        if (k > 3 || end - q < k)
            return 0;
        for (len = 0; k > 0; k--)
            len = (len << 8) | *q++;
    }
    if ((size_t)(end - q) < len)
        return 0;
    *content = q;
    *n = len;
    *p = q + len;
    return 1;
}

static int64_t get_number(const unsigned char *c, size_t n, int is_signed)
{
    int64_t v = (is_signed && n > 0 && (c[0] & 0x80)) ? -1 : 0;
    size_t i;
    for (i = 0; i < n && i < 9; i++)
        v = (int64_t)((uint64_t)v << 8) | c[i];
    return v;
}

static int get_oid(const unsigned char *c, size_t n, AsnObjectIdentifier *oid)
{
    unsigned int ids[256], count = 0, v = 0;
    size_t i;
    for (i = 0; i < n && count < 255; i++) {
        v = (v << 7) | (c[i] & 0x7F);
        if (c[i] & 0x80)
            continue;
        if (count == 0) {
            ids[count++] = v < 80 ? v / 40 : 2;
            ids[count++] = v < 80 ? v % 40 : v - 80;
        } else
            ids[count++] = v;
        v = 0;
    }
    oid->ids = malloc((count ? count : 1) * sizeof(unsigned int));
    memcpy(oid->ids, ids, count * sizeof(unsigned int));
    oid->idLength = count;
    return 1;
}

static void free_value(AsnAny *value)
{
    if (value->asnType == ASN_OBJECTIDENTIFIER)
        free(value->asnValue.object.ids);
    else if ((value->asnType == ASN_OCTETSTRING || value->asnType == ASN_IPADDRESS || value->asnType == ASN_OPAQUE)
             && value->asnValue.string.dynamic)
        free(value->asnValue.string.stream);
    memset(value, 0, sizeof *value);
}

static void get_value(unsigned char tag, const unsigned char *c, size_t n, AsnAny *value)
{
    value->asnType = tag;
    switch (tag) {
    case ASN_INTEGER:
        value->asnValue.number = (int)get_number(c, n, 1);
        break;
    case ASN_OCTETSTRING: case ASN_IPADDRESS: case ASN_OPAQUE:
        value->asnValue.string.stream = malloc(n ? n : 1);
        memcpy(value->asnValue.string.stream, c, n);
        value->asnValue.string.length = (unsigned int)n;
        value->asnValue.string.dynamic = 1;
        break;
    case ASN_OBJECTIDENTIFIER:
        get_oid(c, n, &value->asnValue.object);
        break;
    case ASN_COUNTER64:
        value->asnValue.counter64 = (uint64_t)get_number(c, n, 0);
        break;
    case ASN_NULL:
        break;
    default: /* Counter32, Gauge32, TimeTicks, UInteger32 */
        value->asnValue.unsigned32 = (unsigned int)get_number(c, n, 0);
        break;
    }
}

/*
 * Decodes an answer to request id: its error status and index and, when there is no error, its
 * bindings in place of the request's. Returns 0 for a packet that is not that answer.
 */
static int read_response(const unsigned char *packet, size_t size, int id, SnmpVarBindList *vbl,
                         int *errorStatus, int *errorIndex)
{
    const unsigned char *p = packet, *end = packet + size, *c, *pdu, *pdu_end, *list, *list_end;
    unsigned char tag;
    size_t n;
    unsigned int i;
    if (!get_tlv(&p, end, &tag, &c, &n) || tag != 0x30)
        return 0;
    p = c; end = c + n;
    if (!get_tlv(&p, end, &tag, &c, &n) || !get_tlv(&p, end, &tag, &c, &n)   /* version, community */
        || !get_tlv(&p, end, &tag, &pdu, &n) || tag != PDU_RESPONSE)
        return 0;
    pdu_end = pdu + n;
    if (!get_tlv(&pdu, pdu_end, &tag, &c, &n) || (int)get_number(c, n, 1) != id)
        return 0;
    if (!get_tlv(&pdu, pdu_end, &tag, &c, &n))
        return 0;
    *errorStatus = (int)get_number(c, n, 1);
    if (!get_tlv(&pdu, pdu_end, &tag, &c, &n))
        return 0;
    *errorIndex = (int)get_number(c, n, 1);
    if (*errorStatus != 0)
        return 1;
    if (!get_tlv(&pdu, pdu_end, &tag, &list, &n))
        return 0;
    list_end = list + n;
    for (i = 0; i < vbl->len; i++) {
        const unsigned char *vb, *vb_end, *name;
        size_t name_n;
        if (!get_tlv(&list, list_end, &tag, &vb, &n))
            break;
        vb_end = vb + n;
        if (!get_tlv(&vb, vb_end, &tag, &name, &name_n) || !get_tlv(&vb, vb_end, &tag, &c, &n))
            break;
        free(vbl->list[i].name.ids);
        get_oid(name, name_n, &vbl->list[i].name);
        free_value(&vbl->list[i].value);
        get_value(tag, c, n, &vbl->list[i].value);
    }
    return 1;
}

int SnmpMgrRequest(void *handle, unsigned char requestType, SnmpVarBindList *vbl,
                   int *errorStatus, int *errorIndex)
{
    Session *session = handle;
    unsigned char *list = malloc(MAX_PACKET), *pdu = malloc(MAX_PACKET), *packet = malloc(MAX_PACKET);
    size_t n = 0, m;
    unsigned int i;
    int attempt, answered = 0, id;
    if (session == NULL || vbl == NULL) {
        free(list); free(pdu); free(packet);
        return 0;
    }
    id = ++session->request_id;
    for (i = 0; i < vbl->len; i++) {
        unsigned char vb[1100];
        size_t k = put_oid(vb, &vbl->list[i].name);
        vb[k++] = ASN_NULL; vb[k++] = 0;
        n += put_tlv(list + n, 0x30, vb, k);
    }
    m = put_integer(pdu, id);
    m += put_integer(pdu + m, 0);
    m += put_integer(pdu + m, 0);
    m += put_tlv(pdu + m, 0x30, list, n);
    n = put_tlv(list, requestType, pdu, m);
    m = put_integer(pdu, 0);                        /* SNMPv1 */
    m += put_tlv(pdu + m, ASN_OCTETSTRING, (const unsigned char *)session->community, strlen(session->community));
    memcpy(pdu + m, list, n);
    n = put_tlv(packet, 0x30, pdu, m + n);

    for (attempt = 0; attempt <= session->retries && !answered; attempt++) {
        struct timespec start, now;
        int left = session->timeout;
        send(session->socket, packet, n, 0);
        clock_gettime(CLOCK_MONOTONIC, &start);
        while (!answered && left > 0) {
            struct pollfd fd = { session->socket, POLLIN, 0 };
            if (poll(&fd, 1, left) > 0) {
                ssize_t got = recv(session->socket, list, MAX_PACKET, 0);
                if (got > 0)
                    answered = read_response(list, (size_t)got, id, vbl, errorStatus, errorIndex);
            }
            clock_gettime(CLOCK_MONOTONIC, &now);
            left = session->timeout - (int)((now.tv_sec - start.tv_sec) * 1000 + (now.tv_nsec - start.tv_nsec) / 1000000);
        }
    }
    free(list); free(pdu); free(packet);
    if (!answered)
        errno = SNMP_MGMTAPI_TIMEOUT;
    return answered;
}

int SnmpMgrStrToOid(const char *text, AsnObjectIdentifier *oid)
{
    static const unsigned int mib2[] = { 1, 3, 6, 1, 2, 1 };
    unsigned int ids[256], count = 0;
    const char *p = text;
    if (text == NULL || oid == NULL)
        return 0;
    if (*p == '.')
        p++;
    else {
        memcpy(ids, mib2, sizeof mib2);
        count = 6;
    }
    while (*p != 0 && count < 256) {
        char *next;
        if (*p < '0' || *p > '9')
            return 0;
        ids[count++] = (unsigned int)strtoul(p, &next, 10);
        p = next;
        if (*p == '.' && p[1] != 0)
            p++;
        else if (*p != 0)
            return 0;
    }
    oid->ids = malloc((count ? count : 1) * sizeof(unsigned int));
    memcpy(oid->ids, ids, count * sizeof(unsigned int));
    oid->idLength = count;
    return 1;
}

int SnmpMgrOidToStr(AsnObjectIdentifier *oid, char **text)
{
    size_t size = 1, n = 0;
    unsigned int i;
    if (oid == NULL || text == NULL)
        return 0;
    size += oid->idLength * 11;
    *text = malloc(size);
    (*text)[0] = 0;
    for (i = 0; i < oid->idLength; i++)
        n += (size_t)snprintf(*text + n, size - n, ".%u", oid->ids[i]);
    return 1;
}
