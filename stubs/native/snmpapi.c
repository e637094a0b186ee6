/*
 * Stands in for snmpapi.dll, the SNMP utility functions that 026's SNMP manager calls: memory of
 * the SNMP API (from the C heap, zeroed, as Windows gives it), freeing of object identifiers and
 * variable-binding lists, and the comparison of object identifiers.
 */
#include <stdlib.h>
#include "snmp.h"

void *SnmpUtilMemAlloc(unsigned int nBytes)
{
    return calloc(1, nBytes ? nBytes : 1);
}

void SnmpUtilMemFree(void *pMem)
{
    free(pMem);
}

void SnmpUtilOidFree(AsnObjectIdentifier *pOid)
{
    if (pOid == NULL)
        return;
    free(pOid->ids);
    pOid->ids = NULL;
    pOid->idLength = 0;
}

/* Frees each binding's name and value, then the list. */
void SnmpUtilVarBindListFree(SnmpVarBindList *pVbl)
{
    unsigned int i;
    if (pVbl == NULL)
        return;
    for (i = 0; pVbl->list != NULL && i < pVbl->len; i++) {
        AsnAny *value = &pVbl->list[i].value;
        SnmpUtilOidFree(&pVbl->list[i].name);
        if (value->asnType == ASN_OBJECTIDENTIFIER)
            SnmpUtilOidFree(&value->asnValue.object);
        else if ((value->asnType == ASN_OCTETSTRING || value->asnType == ASN_IPADDRESS || value->asnType == ASN_OPAQUE)
                 && value->asnValue.string.dynamic)
            free(value->asnValue.string.stream);
    }
    free(pVbl->list);
    pVbl->list = NULL;
    pVbl->len = 0;
}

/* Compares the first nSubIds sub-identifiers; within them a shorter identifier comes first. */
int SnmpUtilOidNCmp(AsnObjectIdentifier *pOid1, AsnObjectIdentifier *pOid2, unsigned int nSubIds)
{
    unsigned int i, len1, len2;
    if (pOid1 == NULL || pOid2 == NULL)
        return 0;
    len1 = pOid1->idLength < nSubIds ? pOid1->idLength : nSubIds;
    len2 = pOid2->idLength < nSubIds ? pOid2->idLength : nSubIds;
    for (i = 0; i < len1 && i < len2; i++)
        if (pOid1->ids[i] != pOid2->ids[i])
            return pOid1->ids[i] < pOid2->ids[i] ? -1 : 1;
    return len1 == len2 ? 0 : (len1 < len2 ? -1 : 1);
}
