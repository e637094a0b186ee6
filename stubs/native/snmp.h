/*
 * The data types of the Windows SNMP API (snmp.h) that the stand-ins for mgmtapi.dll and
 * snmpapi.dll share, laid out as on Windows (x64). A value's asnType is its BER tag.
 */
#ifndef GALTARIX_SNMP_H
#define GALTARIX_SNMP_H

#include <stdint.h>

typedef struct { unsigned int idLength; unsigned int *ids; } AsnObjectIdentifier;
typedef struct { unsigned char *stream; unsigned int length; int dynamic; } AsnOctetString;
typedef struct {
    unsigned char asnType;
    union {
        int number;
        unsigned int unsigned32;
        uint64_t counter64;
        AsnOctetString string;
        AsnObjectIdentifier object;
    } asnValue;
} AsnAny;
typedef struct { AsnObjectIdentifier name; AsnAny value; } SnmpVarBind;
typedef struct { SnmpVarBind *list; unsigned int len; } SnmpVarBindList;

#define ASN_INTEGER 0x02
#define ASN_OCTETSTRING 0x04
#define ASN_NULL 0x05
#define ASN_OBJECTIDENTIFIER 0x06
#define ASN_IPADDRESS 0x40
#define ASN_OPAQUE 0x44
#define ASN_COUNTER64 0x46

#endif
