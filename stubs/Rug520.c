/* Stand-in for Rug520.dll, the native grouping library, which can't be had here. It applies no
   grouping rules: it reports the 34-group classification that the record already carries and
   takes the weights from the caller's table. */
#include <string.h>

static const char *groups = "RADRACRABRAASE3SE2SE1SSCSSBSSACC2CC1CB2CB1CA2CA1IB2IB1IA2IA1"
                            "BB2BB1BA2BA1PE2PE1PD2PD1PC2PC1PB2PB1PA2PA1BC1";

/* A group's place in the weight table: 24 onward in the order above (BC1 at 58), -1 if unknown. */
static int groupNumber(const char *group)
{
    int i;
    for (i = 0; groups[i * 3]; i++)
        if (strncmp(groups + i * 3, group, 3) == 0) return 24 + i;
    return -1;
}

int RugCalc(char *sMdsRecord, char *sRehabType, char *sModel, int iQuarterlyFlag, double *nCmiArray,
            char *sRugHier, char *sRugMax, int *iRugHier, int *iRugMax, double *nCmiValueHier,
            double *nCmiValueMax, int *iAdlSum, int *iCpsCode, char *sRugsVersion, char *sDllVersion,
            int *iError)
{
    const char *hier = sMdsRecord + 1785, *max = sMdsRecord + 1797;
    int h, m;
    if (strcmp(sModel, "34") != 0) return *iError = 1;
    if (strlen(sMdsRecord) < 1800) return *iError = 2;
    h = groupNumber(hier);
    m = groupNumber(max);
    if (h < 0 || m < 0) return *iError = 3;
    memcpy(sRugHier, hier, 3);
    memcpy(sRugMax, max, 3);
    memcpy(sRugsVersion, sMdsRecord + 1788, 2);
    memcpy(sDllVersion, "stub", 4);
    *iRugHier = h;
    *iRugMax = m;
    *nCmiValueHier = nCmiArray[h];
    *nCmiValueMax = nCmiArray[m];
    *iAdlSum = 0;
    *iCpsCode = 0;
    return *iError = 0;
}
