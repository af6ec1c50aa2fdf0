' Wraps the DrmExt.dll accounting interface for .NET callers. The class declares the library's
' table, column, option and validation codes and its exported functions, and adds ss-prefixed
' methods that keep the library handles between calls. ssConnect opens a database connection, and
' every other opener needs that handle: ssStartInput, ssOpenAccount and ssStartAlloc each open one
' handle, kept in a private field that later calls on that area reuse. A document run goes
' ssStartInput, ssSetOptions, then ssStartDocument or ssOpenDocument, ssAddLine once per row,
' ssValidate and ssPost, and ends with ssStopInput and ssDisConnect. Most wrappers catch any
' exception and return False, zero or an empty string instead.
Imports System.Runtime.InteropServices

''' <summary>
''' One instance holds at most one connection, one input, one account and one allocation handle at a
''' time. Calling an opener again replaces the stored handle without closing the earlier one, so
''' close each handle through its matching ss method before opening another of the same kind.
''' </summary>
Public Class clsDream31
    ''' <summary>
    ''' Connection handle from SqsConnectDB. ssConnect sets it and ssDisConnect resets it to 0.
    ''' SqsOpenInput, SqsOpenAccount and SqsAllocOpen all receive it, so ssConnect must run before
    ''' any of those openers.
    ''' </summary>
    Dim mintDBID As Integer
    ''' <summary>
    ''' Input handle from SqsOpenInput. ssSetOptions, every document method, ssValidate and ssPost
    ''' use it. ssStopInput resets it to 0 once the close call returns.
    ''' </summary>
    Dim mintInputID As Integer
    ''' <summary>
    ''' Account handle from ssOpenAccount. The get, new, set, update and close account methods all
    ''' act on whichever record this handle currently holds.
    ''' </summary>
    Dim mintAccountID As Integer
    ''' <summary>
    ''' Allocation handle from SqsAllocOpen. The select, allocate-row, post and close allocation
    ''' methods all pass it to the library.
    ''' </summary>
    Dim mintAllocID As Integer
    ''' <summary>
    ''' Document type from the last ssStartDocument or ssOpenDocument call. It is stored before the
    ''' library is asked to start that type, and ssPost uses it as the prefix of the reference it
    ''' returns.
    ''' </summary>
    Dim mstrDocType As String

    ''' <summary>
    ''' Public Integer handle fields. The ss methods keep their handles in the private m fields
    ''' above, so writing these does not change which handle the wrappers pass to the library.
    ''' </summary>
    Public SqsDB As Integer
    Public SqsInput As Integer
    Public SqsAccount As Integer
    Public SqsCurrencyRates As Integer
    Public SqsPOrder As Integer

    'Dream31 declarations
    'Tables accessed by the SqsOpenTable function.
    Public Const QT_ABAL As Short = 1001
    ''' <summary>
    ''' Table identifiers for the TableID argument of SqsOpenTable, numbered upward from 1001.
    ''' QV_PAYLISTSEL at 1042 has a QV prefix but sits in the same unbroken run.
    ''' </summary>
    Public Const QT_APBAL As Short = 1002
    Public Const QT_ACCOUNT As Short = 1003
    Public Const QT_ACCTKEYS As Short = 1004
    Public Const QT_ALLOCATION As Short = 1005
    Public Const QT_BANKACCT As Short = 1006
    Public Const QT_BANKDETS As Short = 1007
    Public Const QT_COMMENTS As Short = 1008
    Public Const QT_DCURRENCY As Short = 1009
    Public Const QT_MCURRENCY As Short = 1010
    Public Const QT_DETAILS As Short = 1011
    Public Const QT_DOCTYPE As Short = 1012
    Public Const QT_DOCTYPERANGE As Short = 1013
    Public Const QT_DOCUMENT As Short = 1014
    Public Const QT_DTCOLUMN As Short = 1015
    Public Const QT_DTEDIT As Short = 1016
    Public Const QT_DTSTATIC As Short = 1017
    Public Const QT_DTRELATIONS As Short = 1018
    Public Const QT_GROUP As Short = 1019
    Public Const QT_GROUPRANGE As Short = 1020
    Public Const QT_DKEYS As Short = 1021
    Public Const QT_MKEYS As Short = 1022
    Public Const QT_LEDGER As Short = 1023
    Public Const QT_MESSAGES As Short = 1024
    Public Const QT_NAMEACCOUNT As Short = 1025
    Public Const QT_NAMEBANKINFO As Short = 1026
    Public Const QT_NAMETERMS As Short = 1027
    Public Const QT_NAMETURNOVER As Short = 1028
    Public Const QT_NBAL As Short = 1029
    Public Const QT_NPBAL As Short = 1030
    Public Const QT_NOMINAL As Short = 1031
    Public Const QT_NOMKEYS As Short = 1032
    Public Const QT_PARAMNUMS As Short = 1033
    Public Const QT_PAYLIST As Short = 1034
    Public Const QT_PAYLISTDET As Short = 1035
    Public Const QT_PERIOD As Short = 1036
    Public Const QT_TAXACCOUNT As Short = 1037
    Public Const QT_USER As Short = 1038
    Public Const QT_USERGROUP As Short = 1039
    Public Const QT_IMPDOCUMENT As Short = 1040
    Public Const QT_IMPDETAILS As Short = 1041
    Public Const QV_PAYLISTSEL As Short = 1042
    'Virtual tables
    Public Const QT_TBSEL As Short = 1043
    ''' <summary>
    ''' Virtual table identifiers continue the same numbering from 1043 to 1062, so they go through
    ''' the same TableID argument.
    ''' </summary>
    Public Const QT_SUBCONTRACT As Short = 1044
    Public Const QT_CRDETAILS As Short = 1045
    Public Const QT_USERGROUPMENU As Short = 1046
    Public Const QT_MKEYVALUES As Short = 1047
    Public Const QT_M_IMFOLDERS As Short = 1048
    Public Const QT_M_IMIMAGES As Short = 1049
    Public Const QT_PERBAL As Short = 1050
    Public Const QT_KEYTITLES As Short = 1051
    Public Const QT_V_NOMKEYS As Short = 1052
    Public Const QT_V_ACCTKEYS As Short = 1053
    Public Const QT_BUDGET As Short = 1054
    Public Const QT_NPBUDGET As Short = 1055
    Public Const QT_UGACCESS As Short = 1056
    Public Const QT_HIERROOTS As Short = 1057
    Public Const QT_HIERARCHY As Short = 1058
    Public Const QT_QRCOLUMN As Short = 1059
    Public Const QT_REPORT As Short = 1060
    Public Const QT_KEYLIST As Short = 1061
    Public Const QT_KEYLISTKEY As Short = 1062

    'Record Column Constants
    Public Const QC_ACCCURRENCY As Short = 2001
    ''' <summary>
    ''' Column and item identifiers, from 2001 upward but not in name order: QC_ADDRESSFORMAT is
    ''' 2244 while its neighbours are near 2007. They are the ItemID or Field values for SqsSetItem,
    ''' SqsSetRowItem, SqsSetAccountItem and SqsSetField, so the number sent is what counts, not the
    ''' position in this list.
    ''' </summary>
    Public Const QC_ACCESS As Short = 2002
    Public Const QC_ACCOUNT As Short = 2003
    Public Const QC_ACCOUNTNUMBER As Short = 2004
    Public Const QC_ACCOUNTRANGE As Short = 2005
    Public Const QC_ACCOUNTTYPE As Short = 2006
    Public Const QC_ADDRESSFORMAT As Short = 2244
    Public Const QC_ADDRESSNAME As Short = 2007
    Public Const QC_ADDRESS1 As Short = 2008
    Public Const QC_ADDRESS2 As Short = 2009
    Public Const QC_ADDRESS3 As Short = 2010
    Public Const QC_ALLOCATION As Short = 2011
    Public Const QC_ALLOCDATE As Short = 2012
    Public Const QC_AMOUNT As Short = 2013
    Public Const QC_AMOUNTTEXT As Short = 2014
    Public Const QC_AUTOMATIC As Short = 2015
    Public Const QC_BALANCE As Short = 2016
    Public Const QC_BANKACCT As Short = 2017
    Public Const QC_BANKNAME As Short = 2018
    Public Const QC_BANKTYPE As Short = 2019
    Public Const QC_BOXMILLIONS As Short = 2020
    Public Const QC_BOXHUNTHOU As Short = 2021
    Public Const QC_BOXTENTHOU As Short = 2022
    Public Const QC_BOXTHOUSANDS As Short = 2023
    Public Const QC_BOXHUNDREDS As Short = 2024
    Public Const QC_BOXTENS As Short = 2025
    Public Const QC_BOXUNITS As Short = 2026
    Public Const QC_BOXPENCE As Short = 2027
    Public Const QC_BUDGET As Short = 2245
    Public Const QC_CALCDISCOUNTS As Short = 2028
    Public Const QC_CHANGEID As Short = 2251
    Public Const QC_COLUMNNAME As Short = 2029
    Public Const QC_COMBINEREMIT As Short = 2030
    Public Const QC_COMMID As Short = 2031
    Public Const QC_COMMTEXT As Short = 2032
    Public Const QC_CONTACT As Short = 2033
    Public Const QC_COUNTRY As Short = 2034
    Public Const QC_COUNTY As Short = 2035
    Public Const QC_CREDITLIMIT As Short = 2036
    Public Const QC_CURRENCY As Short = 2037
    Public Const QC_DESCRIPTION As Short = 2038
    Public Const QC_DETAILSTATUS As Short = 2039
    Public Const QC_DETCOUNT As Short = 2040
    Public Const QC_DISCOUNT As Short = 2041
    Public Const QC_DOCCOUNT As Short = 2042
    Public Const QC_DOCCURRENCY As Short = 2043
    Public Const QC_DOCDATE As Short = 2044
    Public Const QC_DOCNUM As Short = 2045
    Public Const QC_DOCTYPE As Short = 2046
    Public Const QC_DUEDATE As Short = 2047
    Public Const QC_ENDDATE As Short = 2048
    Public Const QC_EXTERNALALLOC As Short = 2049
    Public Const QC_FACTORACCOUNT As Short = 2050
    Public Const QC_FACTORLEDGER As Short = 2051
    Public Const QC_FAXNO As Short = 2052
    Public Const QC_FIRSTNUMBER As Short = 2053
    Public Const QC_FROMACCOUNT As Short = 2054
    Public Const QC_FROMITEM As Short = 2055
    Public Const QC_GROUPNAME As Short = 2056
    Public Const QC_GROUPTYPE As Short = 2057
    Public Const QC_IM_FOLDERNUM As Short = 2234
    Public Const QC_IM_FOLDERNAME As Short = 2235
    Public Const QC_IM_COMMENTID As Short = 2236
    Public Const QC_IM_IMAGEID As Short = 2237
    Public Const QC_IM_PAGEID As Short = 2238
    Public Const QC_INC_EXCLUDE As Short = 2058
    Public Const QC_INPUTALLOWED As Short = 2281
    Public Const QC_INPUTDATE As Short = 2059
    Public Const QC_INPUTTIME As Short = 2257
    Public Const QC_KEYFIELD As Short = 2060
    Public Const QC_KEYLEDGER As Short = 2061
    Public Const QC_KEYNAME As Short = 2062
    Public Const QC_KEYVALUE As Short = 2063
    Public Const QC_LASTNUMBER As Short = 2064
    Public Const QC_LASTSHEET As Short = 2065
    Public Const QC_LEDGER As Short = 2066
    Public Const QC_LINENUM As Short = 2067
    Public Const QC_MEDIADATE As Short = 2068
    Public Const QC_MEDIATYPE As Short = 2069
    Public Const QC_MESSAGENUM As Short = 2070
    Public Const QC_MESSAGETEXT As Short = 2071
    Public Const QC_MNEMONIC As Short = 2072
    Public Const QC_NEXTNUMBER As Short = 2073
    Public Const QC_NOMCURRENCY As Short = 2074
    Public Const QC_NODP As Short = 2075
    Public Const QC_NOMINAL As Short = 2076
    Public Const QC_PARAMKEY As Short = 2077
    Public Const QC_PARAMVALUE As Short = 2078
    Public Const QC_PAYLIST As Short = 2080
    Public Const QC_PERIOD As Short = 2081
    Public Const QC_PERIODEND As Short = 2082
    Public Const QC_POSTCODE1 As Short = 2083
    Public Const QC_POSTCODE2 As Short = 2084
    Public Const QC_POSTTOWN As Short = 2085
    Public Const QC_PRENAME As Short = 2086
    Public Const QC_RANGE As Short = 2087
    Public Const QC_RANGETYPE As Short = 2088
    Public Const QC_RATE As Short = 2089
    Public Const QC_REFNO As Short = 2090
    Public Const QC_REVERSAL As Short = 2091
    Public Const QC_REVERSALN As Short = 2092
    Public Const QC_RSCOMMENT As Short = 2093
    Public Const QC_SALUTATION As Short = 2095
    Public Const QC_SHEETNUM As Short = 2096
    Public Const QC_SHOWTURNOVER As Short = 2097
    Public Const QC_SHOWUSERVALUE As Short = 2098
    Public Const QC_SORTCODE As Short = 2099
    Public Const QC_SQSUSERGROUP As Short = 2100
    Public Const QC_STARTDATE As Short = 2101
    Public Const QC_STATUS As Short = 2102
    Public Const QC_SYMBOL As Short = 2103
    Public Const QC_TABORDER As Short = 2246
    Public Const QC_TAXCTRYCODE As Short = 2104
    Public Const QC_TAXCODE As Short = 2105
    Public Const QC_TAXNUMBER As Short = 2106
    Public Const QC_TAXRATE As Short = 2107
    Public Const QC_TAXSTATUS As Short = 2108
    Public Const QC_TELEPHONE As Short = 2109
    Public Const QC_TERMDAYS As Short = 2110
    Public Const QC_TERMMONTHS As Short = 2111
    Public Const QC_TERMRATE As Short = 2112
    Public Const QC_TERMS As Short = 2113
    Public Const QC_TERMTYPE As Short = 2114
    Public Const QC_TITLE As Short = 2115
    Public Const QC_TOACCOUNT As Short = 2116
    Public Const QC_TOITEM As Short = 2117
    Public Const QC_TRANSDATE As Short = 2118
    Public Const QC_TRANSTYPE As Short = 2119
    Public Const QC_TURNOVER As Short = 2120
    Public Const QC_TYPE As Short = 2121
    Public Const QC_USERID As Short = 2122
    Public Const QC_USERREF As Short = 2123
    Public Const QC_USERVALUE As Short = 2124
    Public Const QC_VALUE As Short = 2125
    Public Const QC_XACCOUNT As Short = 2126
    Public Const QC_XLEDGER As Short = 2127
    Public Const QC_YEARCODE As Short = 2128
    Public Const QC_IMPACCCURRENCY As Short = 2129
    Public Const QC_IMPACCOUNT As Short = 2130
    Public Const QC_IMPALLOCATION As Short = 2131
    Public Const QC_IMPCOMMID As Short = 2132
    Public Const QC_IMPDESCRIPTION As Short = 2133
    Public Const QC_IMPDETAILSTATUS As Short = 2134
    Public Const QC_IMPDISCOUNT As Short = 2135
    Public Const QC_IMPDOCCURRENCY As Short = 2136
    Public Const QC_IMPDOCDATE As Short = 2137
    Public Const QC_IMPDOCNUM As Short = 2138
    Public Const QC_IMPDOCTYPE As Short = 2139
    Public Const QC_IMPDUEDATE As Short = 2140
    Public Const QC_IMPINPDATE As Short = 2141
    Public Const QC_IMPNOMCURRENCY As Short = 2142
    Public Const QC_IMPNOMINAL As Short = 2143
    Public Const QC_IMPPERIOD As Short = 2144
    Public Const QC_IMPREFNO As Short = 2145
    Public Const QC_IMPUSERID As Short = 2146
    Public Const QC_IMPUSERVALUE As Short = 2147
    Public Const QC_IMPVALUE As Short = 2148
    Public Const QC_IMPXACCOUNT As Short = 2149
    Public Const QC_IMPXLEDGER As Short = 2150
    Public Const QC_IMPYEARCODE As Short = 2151
    Public Const QC_CERTTYPE As Short = 2152
    Public Const QC_CERTNUM As Short = 2153
    Public Const QC_CERTSTARTDATE As Short = 2154
    Public Const QC_CERTEXPDATE As Short = 2155
    Public Const QC_INSELCOMPNAME As Short = 2239
    Public Const QC_INSELPOLICYNUM As Short = 2240
    Public Const QC_INSELAMOUNT As Short = 2241
    Public Const QC_INSELEXPDATE As Short = 2242
    Public Const QC_INSELEVIDENCE As Short = 2243
    Public Const QC_INSCOMPNAME As Short = 2156
    Public Const QC_INSPOLICYNUM As Short = 2157
    Public Const QC_INSAMOUNT As Short = 2158
    Public Const QC_INSEXPDATE As Short = 2159
    Public Const QC_INSEVIDENCE As Short = 2160
    'CIS 048 Different Rate of Retention
    Public Const QC_RETMETHOD As Short = 2161
    ''' <summary>
    ''' The retention columns 2161 to 2163 are followed directly by layout and format items from
    ''' 2164, still in one numeric run.
    ''' </summary>
    Public Const QC_RETRATE As Short = 2162
    Public Const QC_RETLIMIT As Short = 2163
    Public Const QC_DX As Short = 2164
    Public Const QC_DY As Short = 2165
    Public Const QC_DWIDTH As Short = 2166
    Public Const QC_DHEIGHT As Short = 2167
    Public Const QC_HEADHEIGHT As Short = 2168
    Public Const QC_FOOTHEIGHT As Short = 2169
    Public Const QC_BARHEIGHT As Short = 2170
    Public Const QC_COLUMNPOS As Short = 2171
    Public Const QC_JUSTIFICATION As Short = 2172
    Public Const QC_CELLPLACES As Short = 2173
    Public Const QC_HEADING As Short = 2174
    Public Const QC_FORMAT As Short = 2175
    Public Const QC_EXTENT As Short = 2176
    Public Const QC_DTYPE As Short = 2177
    Public Const QC_MODE As Short = 2178
    Public Const QC_DISPONLY As Short = 2179
    Public Const QC_HIDDEN As Short = 2180
    Public Const QC_CRDOCTYPE As Short = 2181
    Public Const QC_DATEW As Short = 2182
    Public Const QC_DOCTW As Short = 2183
    Public Const QC_DOCNW As Short = 2184
    Public Const QC_DESCW As Short = 2185
    Public Const QC_DVALW As Short = 2186
    Public Const QC_CVALW As Short = 2187
    Public Const QC_RTOTW As Short = 2188
    Public Const QC_COLH As Short = 2189
    Public Const QC_CONTENTS As Short = 2190
    Public Const QC_XPOS As Short = 2191
    Public Const QC_YPOS As Short = 2192
    Public Const QC_XEXT As Short = 2193
    Public Const QC_YEXT As Short = 2194
    Public Const QC_POUNDSIGN As Short = 2195
    Public Const QC_LFHEIGHT As Short = 2196
    Public Const QC_LFWEIGHT As Short = 2197
    Public Const QC_LFITALIC As Short = 2198
    Public Const QC_LFFACENAME As Short = 2199
    Public Const QC_MESSAGE As Short = 2200
    Public Const QC_ORIENT As Short = 2201
    Public Const QC_PAGECOUNT As Short = 2202
    Public Const QC_BITMAP As Short = 2203
    Public Const QC_FILENAME As Short = 2204
    Public Const QC_DTDOCNAME As Short = 2205
    Public Const QC_DTTYPE As Short = 2206
    Public Const QC_DTNOMINAL As Short = 2207
    Public Const QC_DTACCOUNT As Short = 2208
    Public Const QC_DTVALUE As Short = 2209
    Public Const QC_DTQTY As Short = 2210
    Public Const QC_DTDESC As Short = 2211
    Public Const QC_DTSEQTYPE As Short = 2212
    Public Const QC_DTINTTYPE As Short = 2213
    Public Const QC_DTCOLOR As Short = 2214
    Public Const QC_DTDOCTYPE As Short = 2215
    Public Const QC_DTREGISTER As Short = 2216
    Public Const QC_ITEMID As Short = 2217
    Public Const QC_MENUTEXT As Short = 2218
    Public Const QC_VATDEFCTRYCODE As Short = 2219
    Public Const QC_HIGHDATE As Short = 2220
    Public Const QC_HIGHYEARCODE As Short = 2221
    Public Const QC_HIGHPERIOD As Short = 2222
    Public Const QC_MKEYVALUE As Short = 2223
    Public Const QC_MKEYENTRIES As Short = 2224
    Public Const QC_MKEYSTATE As Short = 2225
    Public Const QC_DTREGINPUT As Short = 2226
    Public Const QC_DTREGREG As Short = 2227
    Public Const QC_MKEYVALNAME As Short = 2228
    Public Const QC_MKEYVALVALUE As Short = 2229
    Public Const QC_MKEYVALTITLE As Short = 2230
    Public Const QC_PWEXP As Short = 2231
    Public Const QC_PWLASTCHANGE As Short = 2232
    Public Const QC_PWLASTPW As Short = 2233
    Public Const QC_NODE As Short = 2247
    Public Const QC_ROOT As Short = 2248
    Public Const QC_PARENT As Short = 2249
    Public Const QC_NL1 As Short = 2250
    Public Const QC_STRING1 As Short = 2252
    Public Const QC_STRING2 As Short = 2253
    Public Const QC_WRITEOFFLIMIT As Short = 2254
    Public Const QC_WRITEOFFDOCTYPE As Short = 2255
    Public Const QC_CURRDIFFDOCTYPE As Short = 2256
    Public Const QC_QRCOLNAME As Short = 2258
    Public Const QC_QRBASECOL As Short = 2259
    Public Const QC_QRFROMPERIOD As Short = 2260
    Public Const QC_QRTOPERIOD As Short = 2261
    Public Const QC_QRRANGETYPE As Short = 2262
    Public Const QC_QRCOLUMNID As Short = 2263
    Public Const QC_REPORTNAME As Short = 2264
    Public Const QC_COLNUM As Short = 2265
    Public Const QC_AUTHID As Short = 2266
    Public Const QC_PREVDATE As Short = 2267
    Public Const QC_PREVTIME As Short = 2268
    Public Const QC_TOLIMIT As Short = 2269
    Public Const QC_KEYLIST As Short = 2270
    Public Const QC_KEYLISTKEY As Short = 2271
    Public Const QC_KEYLISTNUMBER As Short = 2272
    Public Const QC_KEYLISTVALUE As Short = 2273
    Public Const QC_KEYLISTTEXT As Short = 2274
    'Pseudo columns (non-database)
    Public Const QC_DTUSER1 As Short = 2275
    ''' <summary>
    ''' These items are in the same Short range as the database columns. ssAddLine writes
    ''' QC_USERFIELD1 to QC_USERFIELD3 with the same row call as real columns.
    ''' </summary>
    Public Const QC_DTUSER2 As Short = 2276
    Public Const QC_DTUSER3 As Short = 2277
    Public Const QC_USERFIELD1 As Short = 2278
    Public Const QC_USERFIELD2 As Short = 2279
    Public Const QC_USERFIELD3 As Short = 2280
    Public Const QC_STRLEN As Short = 2282
    Public Const QC_LEDGERL3TYPE As Short = 2350
    Public Const QC_2NDLEDGER As Short = 2351
    Public Const QC_2NDACCOUNT As Short = 2352
    Public Const QC_L3BALTYPE As Short = 2353
    Public Const QC_ACCOUNTREQ As Short = 2354
    Public Const QC_ACCTBALREQ As Short = 2355
    Public Const QC_L3ALLOCATION As Short = 2356
    Public Const QC_ALTHOMEVAL As Short = 2357
    Public Const QC_2NDCURRENCY As Short = 2358
    Public Const QC_ALTHOMEBAL As Short = 2359
    Public Const QC_ALTCURRENCY As Short = 2360
    Public Const QC_COLUMNID As Short = 2361
    Public Const QC_STARTCHAR As Short = 2362
    Public Const QC_CHARLENGTH As Short = 2363
    Public Const QC_VARIANCE As Short = 2364
    Public Const QC_CHECKDUPL As Short = 2365
    Public Const QC_CURRRATE As Short = 2366
    Public Const QC_SHADOWLEDGER As Short = 2367
    Public Const QC_BASECURRENCY As Short = 2368
    Public Const QC_FIXEDRATE As Short = 2369
    Public Const QC_FUNCTION As Short = 2370
    Public Const QC_CRDR As Short = 2371
    Public Const QC_UDIL3ACCOUNT As Short = 2372
    Public Const QC_ADDRESSNO As Short = 2373
    Public Const QC_ADDRESSTYPE As Short = 2374
    Public Const QC_POSTCODE As Short = 2375
    Public Const QC_URL As Short = 2376
    Public Const QC_PRIADDRESS As Short = 2377
    Public Const QC_CONTACTCOMMENT As Short = 2378
    Public Const QC_TELEPHONE2 As Short = 2379
    Public Const QC_MOBILE As Short = 2380
    Public Const QC_HOMEPHONE As Short = 2381
    Public Const QC_EMAIL As Short = 2382
    Public Const QC_ADDRESSFORMAT2 As Short = 2383
    Public Const QC_SEQUENCENO As Short = 2384
    Public Const QC_DEFAULTADDRESS As Short = 2385
    Public Const QC_OWNERADDRESS As Short = 2386
    Public Const QC_CONTACTTITLE As Short = 2387
    Public Const QC_FIRSTNAME As Short = 2388
    Public Const QC_SURNAME As Short = 2389
    Public Const QC_JOBTITLE As Short = 2390
    Public Const QC_CONTACTID As Short = 2391
    Public Const QC_DEPARTMENT As Short = 2392
    Public Const QC_BASECOLONLY As Short = 2393
    Public Const QC_LANGUAGE As Short = 2394
    Public Const QC_COLTYPE As Short = 2395
    Public Const QC_FROMPERIOD As Short = 2396
    Public Const QC_COMPANYRANGES As Short = 2397
    Public Const QC_ORDTYPE As Short = 2398
    Public Const QC_ORDNUM As Short = 2399
    Public Const QC_ORDDATE As Short = 2400
    Public Const QC_ADDCODE As Short = 2401
    Public Const QC_DELADDCODE As Short = 2402
    Public Const QC_PRODUCT As Short = 2403
    Public Const QC_ORDQTY As Short = 2404
    Public Const QC_INVQTY As Short = 2405
    Public Const QC_UNITPRICE As Short = 2406
    Public Const QC_TOTALPRICE As Short = 2407
    Public Const QC_DESCTYPE As Short = 2408
    Public Const QC_FULLDESCTYPE As Short = 2409
    Public Const QC_FULLDESC As Short = 2410
    Public Const QC_ORDLEDGER As Short = 2411
    Public Const QC_ORDACCOUNT As Short = 2412
    Public Const QC_COMMITMENTTYPE As Short = 2415
    Public Const QC_FUTUREPERIODS As Short = 2416
    Public Const QC_PARAMGROUP As Short = 2417
    Public Const QC_PARAMSTRING As Short = 2418
    Public Const QC_PARAMCHAR As Short = 2419
    Public Const QC_PARAMShort As Short = 2420
    Public Const QC_PARAMDECIMAL As Short = 2421
    Public Const QC_PARAMDATE As Short = 2422
    Public Const QC_PARAMTIME As Short = 2423
    Public Const QC_GENDOCTYPE As Short = 2424
    Public Const QC_DOCTYPETYPE As Short = 2425
    Public Const QC_PRODUCTTYPE As Short = 2426
    Public Const QC_ORDREFNUM As Short = 2427
    Public Const QC_PROPERTYEX As Short = 2428
    Public Const QC_UDILEDGER As Short = 2429
    Public Const QC_INVVALUE As Short = 2430
    Public Const QC_REFCODE As Short = 2431
    Public Const QC_COMMBUDGET As Short = 2432
    Public Const QC_CONVERTMETHOD As Short = 2433
    Public Const QC_INDEXNAME As Short = 2434
    Public Const QC_VOLUME As Short = 2435
    Public Const QC_WRITEACCESS As Short = 2436
    Public Const QC_BUDGETUSE As Short = 2437
    Public Const QC_RECQTY As Short = 2438
    Public Const QC_REGVALUE As Short = 2439
    Public Const QC_AUTHDATETIME As Short = 2440
    Public Const QC_ISSUEID As Short = 2441
    Public Const QC_ISSUEDATETIME As Short = 2442
    Public Const QC_RECEIVEID As Short = 2443
    Public Const QC_RECEIVEDATETIME As Short = 2444
    Public Const QC_UDIELEMLFUNDERLINE As Short = 2445
    Public Const QC_UDIELEMLFSTRIKEOUT As Short = 2446
    Public Const QC_UDIELEMLFCHARSET As Short = 2447
    Public Const QC_LOGINNAME As Short = 2448
    Public Const QC_OLDUSERID As Short = 2449
    Public Const QC_OLDAUTHID As Short = 2450

    ''' <summary>
    ''' These names repeat existing values: 2351, 2352 and 2358 equal QC_2NDLEDGER, QC_2NDACCOUNT
    ''' and QC_2NDCURRENCY. Either name therefore sends the same item to the library. QC_TRANTYPE at
    ''' 2702 lies outside the 2xxx run above and is the item ssAddLine uses for a row's transaction
    ''' type.
    ''' </summary>
    Public Const QC_L3LEDGER As Short = 2351
    Public Const QC_L3ACCOUNT As Short = 2352
    Public Const QC_L3CURRENCY As Short = 2358
    Public Const QC_TRANTYPE As Short = 2702

    'User InfoPack fields
    'Acc
    Public Const QC_ACCOUNTCUR As Short = 5001
    'Nominal
    Public Const QC_NOMINALCUR As Short = 5002
    ''' <summary>
    ''' InfoPack items start at 5001, apart from the 2xxx database columns, and go through the same
    ''' item arguments.
    ''' </summary>
    Public Const QC_ACCTCURRATE As Short = 5003
    Public Const QC_HOMEVALUE As Short = 5004
    Public Const QC_NOMCURRATE As Short = 5005
    Public Const QC_ACCOUNTTITLE As Short = 5006
    Public Const QC_NOMINALTITLE As Short = 5007
    Public Const QC_LEDGERTYPE As Short = 5008
    Public Const QC_ACCOUNTSTATUS As Short = 5009
    Public Const QC_NOMINALSTATUS As Short = 5010
    Public Const QC_HOMECURRNODP As Short = 5011
    Public Const QC_ACCOUNTCURRNODP As Short = 5012
    Public Const QC_NOMINALCURRNODP As Short = 5013
    Public Const QC_ACCOUNTBALANCE As Short = 5014
    Public Const QC_NOMINALBALANCE As Short = 5015
    Public Const QC_NOMACCTBALANCE As Short = 5016
    Public Const QC_ACCOUNTCURRBAL As Short = 5017
    Public Const QC_NOMINALCURRBAL As Short = 5018
    Public Const QC_NOMACCTCURRBAL As Short = 5019
    Public Const QC_BANKTITLE As Short = 5020
    ' Account2
    Public Const QC_2NDLEDGERTYPE As Short = 5021
    ''' <summary>
    ''' The second-account InfoPack items continue the 5xxx numbering from 5021. No 5033 is declared
    ''' between QC_NOM2NDCURRBAL and QC_INVOICEADDRESS.
    ''' </summary>
    Public Const QC_2NDACCOUNTSTATUS As Short = 5022
    Public Const QC_2NDACCOUNTCURRNODP As Short = 5023
    Public Const QC_2NDACCOUNTCUR As Short = 5024
    Public Const QC_2NDACCOUNTTITLE As Short = 5025
    Public Const QC_2NDACCTCURRATE As Short = 5026
    Public Const QC_2NDACCOUNTBAL As Short = 5027
    Public Const QC_NOMACCT2NDBAL As Short = 5028
    Public Const QC_NOM2NDBAL As Short = 5029
    Public Const QC_2NDACCOUNTCURRBAL As Short = 5030
    Public Const QC_NOMACCT2NDCURRBAL As Short = 5031
    Public Const QC_NOM2NDCURRBAL As Short = 5032
    Public Const QC_INVOICEADDRESS As Short = 5034
    Public Const QC_DELIVERYADDRESS As Short = 5035
    Public Const QC_ONELINEADDRESS As Short = 5036
    Public Const QC_NOMPERBUD As Short = 5037
    Public Const QC_NOMYTDBUD As Short = 5038
    Public Const QC_NOMYERBUD As Short = 5039
    Public Const QC_NOMACCPERBUD As Short = 5040
    Public Const QC_NOMACCYTDBUD As Short = 5041
    Public Const QC_NOMACCYERBUD As Short = 5042
    Public Const QC_NOM2NDPERBUD As Short = 5043
    Public Const QC_NOM2NDYTDBUD As Short = 5044
    Public Const QC_NOM2NDYERBUD As Short = 5045
    Public Const QC_NOMACC2NDPERBUD As Short = 5046
    Public Const QC_NOMACC2NDYTDBUD As Short = 5047
    Public Const QC_NOMACC2NDYERBUD As Short = 5048
    Public Const QC_NOMINALUSERVALUE As Short = 5049
    Public Const QC_ACCOUNTUSERVALUE As Short = 5050
    Public Const QC_NOMACCUSERVALUE As Short = 5051
    Public Const QC_2NDUSERVALUE As Short = 5052
    Public Const QC_NOM2NDUSERVALUE As Short = 5053
    Public Const QC_NOMACC2NDUSERVALUE As Short = 5054


    ''' <summary>
    ''' Each option group begins with the option number passed as mOption to SqsSetOption, followed
    ''' by the values allowed for OptionValue. An option number and a value can share a number, as
    ''' SQSOP_ERRORS and SQSOP_REPORTTERRORS both equal 1, because they travel in different
    ''' arguments.
    ''' </summary>
    Public Const SQSOP_ERRORS As Short = 1
    Public Const SQSOP_SHOWERRORS As Short = 0
    Public Const SQSOP_REPORTTERRORS As Short = 1
    Public Const SQSOP_DONTSHOWERRORS As Short = 2

    ''' <summary>
    ''' Option 2 holds the warning mode. ssSetOptions sends SQSOP_SUPPRESSWARNINGS (1) here, so
    ''' warnings are not shown during its input session.
    ''' </summary>
    Public Const SQSOP_WARNINGS As Short = 2
    Public Const SQSOP_SHOWWARNINGS As Short = 0
    Public Const SQSOP_SUPPRESSWARNINGS As Short = 1
    Public Const SQSOP_REPORTWARNINGS As Short = 2

    ' Discount option Values
    Public Const SQSOP_DISCOUNTS As Short = 3
    ''' <summary>
    ''' Option 3 holds the discount mode. ssSetOptions always sends SQSOP_SUPPRESSDISCOUNTS (1).
    ''' </summary>
    Public Const SQSOP_SHOWDISCOUNTS As Short = 0
    Public Const SQSOP_SUPPRESSDISCOUNTS As Short = 1

    ' CURRENCY OPTION VALUES
    Public Const SQSOP_CURRENCIES As Short = 4
    ''' <summary>
    ''' Option 4 holds the currency mode. ssSetOptions always sends SQSOP_CURRENCIESENTERED (2), the
    ''' only value in this group above 1.
    ''' </summary>
    Public Const SQSOP_SHOWCURRENCIES As Short = 0
    Public Const SQSOP_SUPPRESSCURRENCIES As Short = 1
    Public Const SQSOP_CURRENCIESENTERED As Short = 2

    'POST OPTION VALUES
    Public Const SQSOP_POST As Short = 5
    ''' <summary>
    ''' The post destination values are 0, 1, 2, 4 and 5. No 3 is declared. This class never sends
    ''' option 5, so posting uses whatever value the library holds.
    ''' </summary>
    Public Const SQSOP_TO_BOOKS As Short = 0
    Public Const SQSOP_TO_HOLD As Short = 1
    Public Const SQSOP_TO_REGISTER As Short = 2
    Public Const SQSOP_TO_BOOKS_OR_HOLD As Short = 4
    Public Const SQSOP_TO_TEMPLATE As Short = 5

    'DATE FORMATS
    Public Const SQSOP_DATE_FORMAT As Short = 6
    ''' <summary>
    ''' Option 6 selects where the date format comes from. ssSetOptions chooses SQSOP_DATE_INI (0),
    ''' and the date text written by the document methods is built in dd.MM.yyyy form regardless.
    ''' </summary>
    Public Const SQSOP_DATE_INI As Short = 0
    Public Const SQSOP_DATE_DB As Short = 1
    Public Const SQSOP_DATE_DEFINED As Short = 2

    'DATE CHECK OPTION VALUES
    Public Const SQSOP_DATES As Short = 7
    ''' <summary>
    ''' The date check values 1, 2, 4 and 8 are separate bits, so they can be joined with Or. For
    ''' example, 1 Or 2 Or 8 gives 11, and SQSOP_CHECK_ALL_DATES (0) sets none of them.
    ''' </summary>
    Public Const SQSOP_CHECK_ALL_DATES As Short = 0
    Public Const SQSOP_AFTER_PERIOD_END As Short = 1
    Public Const SQSOP_AFTER_TODAY As Short = 2
    Public Const SQSOP_BEFORE_OLD_DAYS As Short = 4
    Public Const SQSOP_BEFORE_PERIOD_START As Short = 8

    'LISTS OPTION VALUES
    Public Const SQSOP_LISTS As Short = 8
    ''' <summary>
    ''' Option 8 controls pick lists. ssSetOptions sends SQSOP_SUPPRESSLISTS (1) as its last call.
    ''' </summary>
    Public Const SQSOP_SHOWLISTS As Short = 0
    Public Const SQSOP_SUPPRESSLISTS As Short = 1

    'MASTER OPTION VALUES
    Public Const SQSOP_MASTERS As Short = 9
    ''' <summary>
    ''' Option 9 has four values from 0 to 3 for adding masters. This class does not set it.
    ''' </summary>
    Public Const SQSOP_ADDMASTERS As Short = 0
    Public Const SQSOP_ADDNOMINALS As Short = 1
    Public Const SQSOP_ADDACCOUNTS As Short = 2
    Public Const SQSOP_NOMASTERS As Short = 3

    'TAX DATE OPTION VALUES
    Public Const SQSOP_TAXDATES As Short = 10
    ''' <summary>
    ''' Option 10 holds the tax date mode, with 0 and 1 as its values.
    ''' </summary>
    Public Const SQSOP_VALIDTAXDATES As Short = 0
    Public Const SQSOP_INVALIDTAXDATES As Short = 1

    ' SIGN REVERSAL OPTION VALUES
    Public Const SQSOP_SIGNREVERSAL As Short = 11
    ''' <summary>
    ''' Option 11 holds the sign reversal mode, with 0 and 1 as its values.
    ''' </summary>
    Public Const SQSOP_DOSIGNREVERSAL As Short = 0
    Public Const SQSOP_IGNORESIGNREVERSAL As Short = 1

    ' CURRENCY OPTION VALUES
    Public Const SQSOP_DOCUMENTCURRENCY As Short = 12  ' sqsoCurrencies
    ''' <summary>
    ''' Option 12 sets the document currency. ssSetOptions picks SQSOP_SETCURRENCY (2) with a code
    ''' string, or SQSOP_NOCURRENCY (3) with an empty string.
    ''' </summary>
    Public Const SQSOP_FIRSTLINECURRENCY As Short = 0
    Public Const SQSOP_DOCTYPECURRENCY As Short = 1
    Public Const SQSOP_SETCURRENCY As Short = 2
    Public Const SQSOP_NOCURRENCY As Short = 3

    ' REVERSE POSTING OPTION VALUES

    Public Const SQSOP_REVERSE_POSTING As Short = 13
    Public Const SQSOP_DONTREVERSE As Short = 0
    Public Const SQSOP_DOREVERSE As Short = 1
    Public Const SQSOP_REVERSEANDALLOCATE As Short = 2

    ' XREF OPTION VALUES

    Public Const SQSOP_XREF As Short = 14
    Public Const SQSOP_SHOWXREF As Short = 0
    Public Const SQSOP_SUPPRESSXREF As Short = 1
    Public Const SQSOP_NOXREF As Short = 2

    ' SOURCE FOR TRANSACTION VALUES

    Public Const SQSOP_SOURCE As Short = 15          ' sqsoSource
    Public Const SQSOP_FROM_BOOKS As Short = 0       'previously SQSO_FROM_BOOKS
    Public Const SQSOP_FROM_HOLD As Short = 1        'previously SQSO_FROM_HOLD
    Public Const SQSOP_FROM_REGISTER As Short = 2    'previously SQSO_FROM_REGISTER 

    ' BASE ROW VALUES

    Public Const SQSOP_BASE_ROW As Short = 16        'previously sqsoBaseRow
    Public Const SQSOP_BASE_ONE As Short = 0         'previously SQSO_BASE_ONE
    Public Const SQSOP_BASE_ZERO As Short = 1          'previously SQSO_BASE_ZERO

    ' CLOSED PERIOD VALUES

    Public Const SQSOP_CLOSED_PERIODS As Short = 17    'previously sqsoClosedPeriods
    Public Const SQSOP_ALLOW_CLOSED_PERIODS As Short = 0    'previously SQSO_ALLOW_CLOSED_PERIODS
    Public Const SQSOP_DONT_ALLOW_CLOSED As Short = 1    'previously SQSO_DONT_ALLOW_CLOSED

    ' EXISTING DOCUMENT VALUES

    Public Const SQSOP_EXISTING_DOCUMENT As Short = 18     'previously sqsoExistingDocument
    Public Const SQSOP_SET_ALTERNATE As Short = 0
    Public Const SQSOP_DONT_SET_ALTERNATE As Short = 1

    ' TEMPLATE VALUES

    Public Const SQSOP_TEMPLATE As Short = 19
    Public Const SQSOP_USE_TEMPLATE As Short = 0
    Public Const SQSOP_DONT_USE_TEMPLATE As Short = 1

    ' TAXSTATUS VALUES

    Public Const SQSOP_TAXSTATUS As Short = 20
    Public Const SQSOP_VALIDTAXSTATUS As Short = 0
    Public Const SQSOP_INVALIDTAXSTATUS As Short = 1

    ' ALTERNATHE HOME ARE VALUES

    Public Const SQSOP_ALTHOMEVALUES As Short = 21
    Public Const SQSOP_SETALTHOME As Short = 0
    Public Const SQSOP_DONTSETALTHOME As Short = 1

    ' SET PRODUCT INFO VALUES

    Public Const SQSOP_SETPRODUCTINFO As Short = 22
    Public Const SQSOP_SPI_OVERWRITE As Short = 0
    Public Const SQSOP_SPI_RETAIN As Short = 1

    ' CHOOSESUPPLIERLIST VALUES

    Public Const SQSOP_SHOWSUPPLIERLIST As Short = 23
    Public Const SQSOP_SSL_USEDEFAULT As Short = 0
    Public Const SQSOP_SSL_SHOWLIST As Short = 1

    ' DEFINED SUPPLIERS ONLY VALUES

    Public Const SQSOP_DEFINEDSUPPLIERS As Short = 24
    Public Const SQSOP_DS_FORCEDEFINED As Short = 0
    Public Const SQSOP_DS_ALLOWUNDEFINED As Short = 1

    ' EMPTY DELIVERY DATES VALUES

    Public Const SQSOP_EMPTYDELIVERYDATES As Short = 25
    Public Const SQSOP_EDD_SETTOORDERDATE As Short = 0
    Public Const SQSOP_EDD_LEAVEEMPTY As Short = 1

    ' CHECK DELIVERY DATE VALUES

    Public Const SQSOP_CHECKDELIVERYDATES As Short = 26
    Public Const SQSOP_CDD_CHECKALLDATES As Short = 0
    Public Const SQSOP_CDD_BEFORETODAY As Short = 1

    ' CREATE ROW STATUS VALUES

    Public Const SQSOP_CREATEROWSTATUS As Short = 27
    Public Const SQSOP_CRS_OPENONLY As Short = 0
    Public Const SQSOP_CRS_ALLOWANYSTATUS As Short = 1

    ' TAXTURNOVERCURRENCY VALUES

    Public Const SQSOP_TAXTURNOVERCURRENCY As Short = 28
    Public Const SQSOP_TTC_ACCEPTASENTERED As Short = 0
    Public Const SQSOP_TTC_CONVERTTOHOME As Short = 1
    Public Const SQSOP_TTC_CONVERTTOALTHOME As Short = 2

    'setting commitment period values

    Public Const SQSOP_SETCOMMITMENTPERIOD As Short = 29
    Public Const SQSOP_SCP_DELIVERYDATE As Short = 0
    Public Const SQSOP_SCP_ALLOWTOBESET As Short = 1

    ' INVOICECOMMITMENTSTATUS VALUES

    Public Const SQSOP_INVOICEORDERSTATUS As Short = 30
    Public Const SQSOP_IOS_RECEIVEDORPARTIAL As Short = 0
    Public Const SQSOP_IOS_DEFINED As Short = 1

    ' ORDERINVOICESUPPLIERS VALUES

    Public Const SQSOP_ORDERINVOICESUPPLIERS As Short = 31
    Public Const SQSOP_OIS_CANBEANY As Short = 0
    Public Const SQSOP_OIS_MUSTBEONEOFORDER As Short = 1
    Public Const SQSOP_OIS_MUSTMATCH As Short = 2

    ' ORDERINVOICEAUTHID VALUES

    Public Const SQSOP_ORDERINVOICEAUTHID As Short = 32
    Public Const SQSOP_OIA_CANBEANY As Short = 0
    Public Const SQSOP_OIA_MUSTBEONEOFORDER As Short = 1
    Public Const SQSOP_OIA_MUSTMATCH As Short = 2

    ''' <summary>
    ''' This group is declared Integer while SqsSetOption takes Short arguments. Passing these
    ''' values narrows them implicitly, which is harmless for 0 to 33.
    ''' </summary>
    Public Const SQSOP_CHECKFORDUPLICATES As Integer = 33
    Public Const SQSOP_CFD_CHECK As Integer = 0
    Public Const SQSOP_CFD_DONTCHECK As Integer = 1
    Public Const SQSOP_CFD_CHECK_WITH_ERROR As Integer = 2

    ' VALIDATE OPTION VALUES

    Public Const VALIDATE_ALL As Short = 0
    ''' <summary>
    ''' Values for the nOption argument of SqsValidate, SqsValidateRow and their purchase order
    ''' forms. ssValidate uses only VALIDATE_ALL (0), which sits just above this line.
    ''' </summary>
    Public Const VALIDATE_DATE_AND_PERIOD As Short = 1
    Public Const VALIDATE_ALL_ROWS As Short = 2
    Public Const VALIDATE_TOTALS As Short = 3
    Public Const VALIDATE_DOCCURRENCY As Short = 4
    Public Const VALIDATE_DOCCURRENCYRATE As Short = 5
    Public Const VALIDATE_NOMINAL As Short = 6
    Public Const VALIDATE_REVERSE_POSTING As Short = 7
    Public Const VALIDATE_ACCOUNT As Short = 8
    Public Const VALIDATE_DISCOUNTS As Short = 9
    Public Const VALIDATE_XREF As Short = 10
    Public Const VALIDATE_DEFAULT_DATE_AND_PERIOD As Short = 11
    Public Const VALIDATE_2NDACCOUNT As Short = 12
    Public Const VALIDATE_SUPPLIER As Integer = 13
    Public Const VALIDATE_PRODUCT As Integer = 14
    Public Const VALIDATE_ORDERSTATUS As Integer = 15

    ''' <summary>
    ''' From 13 onward the VALIDATE values are declared Integer. They narrow to the Short nOption
    ''' argument when passed.
    ''' </summary>
    Public Const VALIDATE_AUTHID As Integer = 16
    Public Const VALIDATE_INVOICE_ADDRESS As Integer = 17
    Public Const VALIDATE_DELIVERY_ADDRESS As Integer = 18
    Public Const VALIDATE_DELIVERY_DATE As Integer = 19
    Public Const VALIDATE_COMMITMENT As Integer = 20
    Public Const VALIDATE_DOCNUMBER As Integer = 21
    Public Const VALIDATE_ORDNUMBER As Integer = 22

    Public Const VALIDATE_COMMITMENT_PERIOD As Integer = 23
    Public Const VALIDATE_COMMITMENT_YEAR As Integer = 24

    ''' <summary>
    ''' Each Declare binds to an export of DrmExt.dll, and the DLL is loaded on the first call. A
    ''' missing DLL or export raises DllNotFoundException or EntryPointNotFoundException at that
    ''' call, which the Try blocks in the wrappers absorb. With no Ansi, Unicode or Auto keyword,
    ''' String arguments are marshalled as ANSI text, and Boolean results are read as 4-byte Win32
    ''' BOOL values.
    ''' </summary>
    Public Declare Function SqsInitDBProc Lib "DrmExt.dll" () As Boolean
    Public Declare Function SqsEndDBProc Lib "DrmExt.dll" () As Boolean
    ''' <summary>
    ''' SqsConnectDB returns the connection handle that every open call below takes as its SqsDB
    ''' argument.
    ''' </summary>
    Public Declare Function SqsConnectDB Lib "DrmExt.dll" (ByVal ServerName As String, ByVal DBName As String, ByVal UserName As String, ByVal UserPassword As String, ByVal UserCompany As String) As Integer
    Public Declare Function SqsDisconnectDB Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Boolean
    Public Declare Function SqsOpenTable Lib "DrmExt.dll" (ByVal SqsTablePtr As Integer, ByVal SqsDB As Integer, ByVal TableID As Short) As Boolean
    Public Declare Function SqsCloseTable Lib "DrmExt.dll" (ByVal SqsTable As Integer) As Boolean
    Public Declare Function SqsCreateRecord Lib "DrmExt.dll" (ByVal SqsRecordPtr As Integer, ByVal SqsTable As Integer) As Boolean
    Public Declare Function SqsSetField Lib "DrmExt.dll" (ByVal SqsRecord As Integer, ByVal Field As Short, ByVal Value As String) As Boolean
    Public Declare Function SqsInsertRecord Lib "DrmExt.dll" (ByVal SqsRecord As Integer) As Boolean

    'DRM Input
    Public Declare Function SqsGetDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal DocumentType As String, ByVal Docnum As Integer, ByVal ReverseValues As Boolean) As Boolean
    ''' <summary>
    ''' Copy and move take the destination type and number before the source type and number.
    ''' ssReverseDocument relies on this order.
    ''' </summary>
    Public Declare Function SqsCopyDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal DestDoctype As String, ByVal DestDocnum As Integer, ByVal SourceDoctype As String, ByVal SourceDocnum As Integer, ByVal ReverseValues As Boolean) As Boolean
    Public Declare Function SqsMoveDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal DestDoctype As String, ByVal DestDocnum As Integer, ByVal SourceDoctype As String, ByVal SourceDocnum As Integer, ByVal ReverseValues As Boolean) As Boolean
    Public Declare Function SqsDeleteDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal DocumentType As String, ByVal Docnum As Integer) As Boolean
    Public Declare Function SqsDeleteRowOnDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short) As Boolean
    Public Declare Function SqsInsertRowOnDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short) As Boolean
    ''' <summary>
    ''' SqsOpenInput returns the input handle that the option, document, item, validate and post
    ''' functions take as their first argument.
    ''' </summary>
    Public Declare Function SqsOpenInput Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    Public Declare Function SqsSetOption Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal mOption As Short, ByVal OptionValue As Short, ByVal OptionString As String) As Boolean
    Public Declare Function SqsGetOption Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal mOption As Short) As Short
    Public Declare Function SqsSetItemDefault Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByVal ItemValue As String) As Boolean
    Public Declare Function SqsSetRowItemDefault Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short, ByVal ItemValue As String) As Boolean
    Public Declare Function SqsStartDocumentType Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal DocumentType As String) As Boolean
    ''' <summary>
    ''' SqsStartDocument takes only a number. The document type comes from an earlier
    ''' SqsStartDocumentType call on the same input handle.
    ''' </summary>
    Public Declare Function SqsStartDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Docnum As Integer) As Boolean
    Public Declare Function SqsGetDocumentNumber Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Integer
    Public Declare Function SqsGetPostedDocumentNumber Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Integer
    Public Declare Function SqsLastDocumentNumber Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Integer

    'DRM Input
    Public Declare Function SqsSetItem Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByVal ItemValue As String) As Boolean
    ''' <summary>
    ''' Each item reader comes in a buffer form with MaxBufLen, a String form and a VBString form,
    ''' plus a length query. This class reads only the VBString form of the error text.
    ''' </summary>
    Public Declare Function SqsGetItemByRef Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByVal Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsGetItemString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsGetItemVBString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsSetReverseItem Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByVal ItemValue As String) As Boolean
    Public Declare Function SqsGetReverseItemByRef Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByVal Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsGetReverseItemString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsGetReverseItemVBString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsGetDefaultItemByRef Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByVal Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsGetDefaultItemString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsGetDefaultItemVBString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsGetItemLength Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As Short
    ''' <summary>
    ''' SqsSetRowItem takes the value as String. Numbers and dates from ssAddLine therefore reach it
    ''' as text, either formatted or converted implicitly by VB.
    ''' </summary>
    Public Declare Function SqsSetRowItem Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short, ByVal ItemValue As String) As Boolean
    Public Declare Function SqsGetRowItemByRef Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short, ByVal Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsGetRowItemString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short) As String
    Public Declare Function SqsGetRowItemVBString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short) As String
    Public Declare Function SqsGetRowItemLength Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short) As Short
    Public Declare Function SqsValidate Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal nOption As Short) As Boolean
    Public Declare Function SqsValidateRow Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal nOption As Short) As Boolean
    Public Declare Function SqsPost Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Boolean
    Public Declare Function SqsCloseInput Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Boolean

    'DRM Warning
    Public Declare Sub SqsShowError Lib "DrmExt.dll" ()
    ''' <summary>
    ''' The error functions take no handle, so they report the library's last error whatever the
    ''' area. ssValidate and ssGetVBErrorText treat a non-zero SqsGetErrorNumber as an error being
    ''' pending.
    ''' </summary>
    Public Declare Function SqsGetErrorText Lib "DrmExt.dll" () As String
    Public Declare Function SqsGetVBErrorText Lib "DrmExt.dll" () As String
    Public Declare Function SqsGetErrorTextByRef Lib "DrmExt.dll" (ByVal Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsGetErrorLength Lib "DrmExt.dll" () As Short
    Public Declare Function SqsGetErrorNumber Lib "DrmExt.dll" () As Short
    ''' <summary>
    ''' Warnings are counted per input handle and read by index. ssSetOptions suppresses their
    ''' display for its input.
    ''' </summary>
    Public Declare Function SqsGetWarningCount Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Short
    Public Declare Function SqsGetWarning Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Warning As Short) As String
    Public Declare Function SqsGetVBWarning Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Warning As Short) As String
    Public Declare Function SqsGetWarningByRef Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Warning As Short, ByVal Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsGetWarningLength Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Warning As Short) As Short
    Public Declare Sub SqsResetWarnings Lib "DrmExt.dll" (ByVal SqsInput As Integer)

    ' Account functions
    Public Declare Function SqsOpenAccount Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    ''' <summary>
    ''' The account functions work on one record at a time, held inside the handle returned by
    ''' SqsOpenAccount.
    ''' </summary>
    Public Declare Function SqsCloseAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean

    'Accounts
    Public Declare Function SqsGetAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal Ledger As String, ByVal Account As String) As Boolean
    ''' <summary>
    ''' Account lookups take the ledger and account codes as separate strings. The same pairing is
    ''' used by ssGetAccount and ssNewAccount.
    ''' </summary>
    Public Declare Function SqsFindAccountByIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal Ledger As String, ByVal IndexValue As String, ByVal ShowList As Boolean) As Short
    Public Declare Function SqsGetNextAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Short
    Public Declare Function SqsNewAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal Ledger As String, ByVal Account As String) As Boolean
    Public Declare Function SqsGetAccountItemLength Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal ItemID As Short) As Short
    Public Declare Function SqsGetAccountItemByRef Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal ItemID As Short, ByVal Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsGetAccountItemString Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsGetAccountItemVBString Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsSetAccountItem Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal ItemID As Short, ByVal Value As String) As Boolean
    Public Declare Function SqsUpdateAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
    Public Declare Function SqsSetAccountOption Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal nOption As Short, ByVal OptionValue As Short, ByVal OptionString As String) As Boolean

    'Account terms
    Public Declare Function SqsFindAccountTerms Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Short
    ''' <summary>
    ''' Terms records on an account are read, updated and added through the same account handle as
    ''' the account itself.
    ''' </summary>
    Public Declare Function SqsGetNextAccountTerms Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
    Public Declare Function SqsGetAccountTermsByIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal Index As Short) As Boolean
    Public Declare Function SqsUpdateAccountTerms Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
    Public Declare Function SqsNewAccountTerms Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean

    'Account index
    Public Declare Function SqsFindAccountIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal IndexName As String) As Short
    ''' <summary>
    ''' Index records on an account are found by name and added as name and value pairs through the
    ''' account handle.
    ''' </summary>
    Public Declare Function SqsGetNextAccountIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
    Public Declare Function SqsUpdateAccountIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
    Public Declare Function SqsNewAccountIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal IndexName As String, ByVal IndexValue As String) As Boolean

    ''' <summary>
    ''' The range search takes a ledger and from and to account codes, and returns a Short.
    ''' </summary>
    Public Declare Function SqsFindAccountsByLedger Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal lpLedger As String, ByVal lpFromAccount As String, ByVal lpToAccount As String) As Short

    ' Allocations
    Public Declare Function SqsAllocOpen Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    ''' <summary>
    ''' The allocation functions share the handle from SqsAllocOpen. Details are added or selected,
    ''' rows are marked, and SqsAllocPost then commits them.
    ''' </summary>
    Public Declare Function SqsAllocAddDetail Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Doctype As String, ByVal Docnum As Integer, ByVal Refno As Integer) As Boolean
    Public Declare Function SqsAllocPost Lib "DrmExt.dll" (ByVal SqsAlloc As Integer) As Boolean
    Public Declare Function SqsAllocReset Lib "DrmExt.dll" (ByVal SqsAlloc As Integer) As Boolean
    Public Declare Function SqsAllocClose Lib "DrmExt.dll" (ByVal SqsAlloc As Integer) As Boolean
    Public Declare Function SqsAllocSelectDetails Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Nominal As String, ByVal Account As String, ByVal WhereClause As String, ByVal OrderBy As String) As Short
    Public Declare Function SqsAllocGetRowItemByRef Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Row As Short, ByVal ItemID As Short, ByVal Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsAllocGetRowItemString Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Row As Short, ByVal ItemID As Short) As String
    Public Declare Function SqsAllocGetRowItemVBString Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Row As Short, ByVal ItemID As Short) As String
    Public Declare Function SqsAllocGetRowItemLength Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Row As Short, ByVal ItemID As Short) As Short
    Public Declare Function SqsAllocateRow Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Row As Short, ByVal Allocate As Boolean) As Boolean

    ' Currency Rates
    Public Declare Function SqsCurrencyRatesOpen Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    ''' <summary>
    ''' Currency conversion takes the value, both currency codes and the date as strings, and
    ''' returns the converted value as a string.
    ''' </summary>
    Public Declare Function SqsCurrencyRatesClose Lib "DrmExt.dll" (ByVal SqsCurrencyRates As Integer) As Boolean
    Public Declare Function SqsConvertAVBValue Lib "DrmExt.dll" (ByVal SqsCurrencyRates As Integer, ByVal FromValue As String, ByVal FromCurrency As String, ByVal ToCurrency As String, ByVal ConvDate As String, ByVal RoundedValue As Boolean) As String

    'Purchase order
    Public Declare Function SqsOpenPurchaseOrder Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    ''' <summary>
    ''' Purchase orders have their own handle from SqsOpenPurchaseOrder, with item, option, validate
    ''' and post calls parallel to the document input ones.
    ''' </summary>
    Public Declare Function SqsClosePurchaseOrder Lib "DrmExt.dll" (ByVal SqsPOrder As Integer) As Boolean

    'Purchase order documents
    Public Declare Function SqsStartPODocType Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal DocumentType As String) As Boolean
    Public Declare Function SqsStartPODocument Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal Docnum As Integer) As Boolean
    Public Declare Function SqsSetPOItem Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal ItemID As Short, ByVal ItemValue As String) As Boolean
    Public Declare Function SqsSetPOOption Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal mOption As Short, ByVal OptionValue As Short, ByVal OptionString As String) As Boolean
    Public Declare Function SqsSetPORowItem Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal Row As Short, ByVal ItemID As Short, ByVal ItemValue As String) As Boolean
    Public Declare Function SqsPostPO Lib "DrmExt.dll" (ByVal SqsPOrder As Integer) As Boolean
    Public Declare Function SqsValidatePO Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal mOption As Short) As Boolean
    Public Declare Function SqsValidatePORow Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal Row As Short, ByVal mOption As Short) As Boolean

    ''' <summary>
    ''' These three order calls take different handles: an input handle, a purchase order handle,
    ''' and the bare database handle.
    ''' </summary>
    Public Declare Function SqsDocumentFromOrder Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal lpOrderType As String, ByVal dwOrderNumber As Integer) As Boolean
    Public Declare Function SqsGetOrder Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal lpOrderType As String, ByVal dwOrderNumber As Integer) As Boolean
    Public Declare Function SqsSetOrderStatus Lib "DrmExt.dll" (ByVal SqsDB As Integer, ByVal lpOrderType As String, ByVal dwOrderNumber As Integer, ByVal lpStatus As String, ByVal lpUser As String) As Boolean

    ''' <summary>
    ''' Calls SqsInitDBProc before connecting and ignores its Boolean result. It then stores the
    ''' handle from SqsConnectDB in mintDBID and returns it. mintDBID is zeroed first, so if either
    ''' call throws the caller gets 0 back. A second call without ssDisConnect replaces the stored
    ''' handle and leaves the first connection open.
    ''' </summary>
    Public Function ssConnect(ByVal strServerName As String, ByVal strDBName As String, ByVal strUserName As String, ByVal strUserPassword As String, ByVal strUserCompany As String) As Integer
        mintDBID = 0
        Try
            SqsInitDBProc()
            mintDBID = SqsConnectDB(strServerName, strDBName, strUserName, strUserPassword, strUserCompany)
        Catch ex As Exception
        End Try
        Return mintDBID
    End Function

    ''' <summary>
    ''' Disconnects the handle in mintDBID, then calls SqsEndDBProc to pair with the SqsInitDBProc
    ''' in ssConnect, and clears mintDBID. The result is that of SqsDisconnectDB, and SqsEndDBProc
    ''' and the reset still run when it returns False. Only an exception skips them, which leaves
    ''' mintDBID set. Input, account and allocation handles are not closed here, so their close
    ''' methods belong before this call.
    ''' </summary>
    Public Function ssDisConnect() As Boolean
        ssDisConnect = False
        Try
            ssDisConnect = SqsDisconnectDB(mintDBID)
            SqsEndDBProc()
            mintDBID = 0
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Opens a document input on the connection in mintDBID, so ssConnect must run first; if
    ''' mintDBID is still 0, the library receives 0 as the database handle. The new handle replaces
    ''' mintInputID and is also returned, and an exception leaves 0.
    ''' </summary>
    Public Function ssStartInput() As Integer
        mintInputID = 0
        Try
            mintInputID = SqsOpenInput(mintDBID)
        Catch ex As Exception
        End Try
        Return mintInputID
    End Function

    ''' <summary>
    ''' Closes the input in mintInputID and returns the library's result. The field is reset to 0
    ''' after the call even when the close reports False, but not when it throws.
    ''' </summary>
    Public Function ssStopInput() As Boolean
        ssStopInput = False
        Try
            ssStopInput = SqsCloseInput(mintInputID)
            mintInputID = 0
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Applies a fixed set of options to mintInputID with one SqsSetOption call each. It returns
    ''' False at the first call the library rejects, and options sent before that stay applied
    ''' because nothing is undone. Call it after ssStartInput and before starting a document.
    ''' strCurrency decides the document currency mode, and blnSuppressXrefs picks the value sent
    ''' for option number 14.
    ''' </summary>
    Public Function ssSetOptions(ByVal blnSuppressXrefs As Boolean, ByVal strCurrency As String) As Boolean
        ssSetOptions = False
        Try
            If strCurrency = "" Then
                ' An empty currency sends SQSOP_NOCURRENCY (3) with an empty string. Any other
                ' text, such as a currency code, is sent with SQSOP_SETCURRENCY (2) as the
                ' OptionString.
                If SqsSetOption(mintInputID, SQSOP_DOCUMENTCURRENCY, SQSOP_NOCURRENCY, "") = False Then Return False
            Else
                If SqsSetOption(mintInputID, SQSOP_DOCUMENTCURRENCY, SQSOP_SETCURRENCY, strCurrency) = False Then Return False
            End If
            If SqsSetOption(mintInputID, SQSOP_CURRENCIES, SQSOP_CURRENCIESENTERED, "") = False Then Return False
            If SqsSetOption(mintInputID, SQSOP_DISCOUNTS, SQSOP_SUPPRESSDISCOUNTS, "") = False Then Return False
            ' SQSOP_DATE_INI is 0. The dates that ssStartDocument and ssAddLine write are built in
            ' dd.MM.yyyy form whichever source this option names.
            If SqsSetOption(mintInputID, SQSOP_DATE_FORMAT, SQSOP_DATE_INI, "") = False Then Return False
            ' Or on the Short constants gives 1 Or 2 Or 8 = 11, which sets the period end, today
            ' and period start bits in a single value.
            If SqsSetOption(mintInputID, SQSOP_DATES, SQSOP_AFTER_PERIOD_END Or SQSOP_AFTER_TODAY Or SQSOP_BEFORE_PERIOD_START, "") = False Then Return False
            ' A second call for the same option number 7 sends SQSOP_BEFORE_OLD_DAYS (4) on its
            ' own, not joined with the 11 sent just before.
            If SqsSetOption(mintInputID, SQSOP_DATES, SQSOP_BEFORE_OLD_DAYS, "") = False Then Return False
            ' The option number sent is 17, the value of VALIDATE_INVOICE_ADDRESS, which also
            ' equals SQSOP_CLOSED_PERIODS. The value is 0, which equals
            ' SQSOP_ALLOW_CLOSED_PERIODS.
            If SqsSetOption(mintInputID, VALIDATE_INVOICE_ADDRESS, SQSOP_SHOWLISTS, "") = False Then Return False
            ' Option number 14 is the value of VALIDATE_PRODUCT and of SQSOP_XREF. True sends 1,
            ' the same number as SQSOP_SUPPRESSXREF, and False sends 0, the same number as
            ' SQSOP_SHOWXREF.
            If blnSuppressXrefs Then
                If SqsSetOption(mintInputID, VALIDATE_PRODUCT, SQSOP_SUPPRESSLISTS, "") = False Then Return False
            Else
                If SqsSetOption(mintInputID, VALIDATE_PRODUCT, SQSOP_SHOWLISTS, "") = False Then Return False
            End If
            If SqsSetOption(mintInputID, SQSOP_WARNINGS, SQSOP_SUPPRESSWARNINGS, "") = False Then Return False
            If SqsSetOption(mintInputID, SQSOP_LISTS, SQSOP_SUPPRESSLISTS, "") = False Then Return False
            ' True is reached only when every one of the calls above returned True. An exception
            ' leaves the preset False.
            ssSetOptions = True
        Catch ex As Exception
        End Try
    End Function

    '************************ DOCUMENT FUNCTIONS *************************************
    Public Function ssOpenDocument(ByVal strDocumentType As String, ByVal strTranType As String, ByVal intDocumentNumber As Integer, ByVal blnReverseValues As Boolean) As Boolean
        ' Loads an existing document into the input handle. It starts the document type, then asks
        ' SqsGetDocument for the given number and passes blnReverseValues through. Both type
        ' strings must be non-empty, or False comes back before any library call and mstrDocType
        ' is unchanged. mstrDocType is set before the library calls, so a later ssPost uses this
        ' type even when loading returned False.
        ssOpenDocument = False
        If strDocumentType = "" Then Return False
        If strTranType = "" Then Return False
        mstrDocType = strDocumentType
        Try
            If SqsStartDocumentType(mintInputID, strDocumentType) = False Then Return False
            If SqsGetDocument(mintInputID, strDocumentType, intDocumentNumber, blnReverseValues) = False Then Return False
            ssOpenDocument = True
        Catch ex As Exception

        End Try
        ' Returns True only after both library calls succeed. A rejected call or an exception
        ' gives False.
        Return ssOpenDocument
    End Function

    ''' <summary>
    ''' Writes a due date into row 1 of the current document and does nothing else; it neither
    ''' validates nor posts. With no argument the Date parameter is Nothing, the zero Date, so no
    ''' library call is made and True comes back. A real date is sent to row 1 only, whatever rows
    ''' ssAddLine filled.
    ''' </summary>
    Public Function ssUpdateDocument(Optional ByVal dtDueDate As Date = Nothing) As Boolean
        ssUpdateDocument = False
        Try
            If dtDueDate <> Nothing Then
                ' The due date is sent as dd.MM.yyyy text.
                If SqsSetRowItem(mintInputID, 1, QC_DUEDATE, Format(dtDueDate, "dd.MM.yyyy")) = False Then Return False
            End If
            ssUpdateDocument = True
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Begins a new document. It sets the type, takes a number from the library when 0 is passed,
    ''' and starts the document with that number. It then writes the header date, and the year code
    ''' and period when they are given. An empty type or a Nothing date returns False before any
    ''' library call. The method returns False at the first call the library rejects, and nothing
    ''' already sent is undone.
    ''' </summary>
    Public Function ssStartDocument(ByVal strDocumentType As String, ByVal strTranType As String, ByVal dtDocumentDate As Date, ByVal intDocumentNumber As Integer, ByVal strYearCode As String, ByVal strPeriod As String) As Boolean
        ssStartDocument = False
        If strDocumentType = "" Then
            Return False
        End If
        If dtDocumentDate = Nothing Then
            Return False
        End If
        mstrDocType = strDocumentType
        Try
            If SqsStartDocumentType(mintInputID, strDocumentType) = False Then Return False
            ' A number of 0 lets the library assign one, requested only after SqsStartDocumentType
            ' has run on this input handle. A non-zero number from the caller is passed on
            ' unchanged, so its uniqueness is left to the library.
            If intDocumentNumber = 0 Then intDocumentNumber = SqsGetDocumentNumber(mintInputID)



            ' The document is started under the type set above. If this call is rejected, no
            ' header items are written.
            If SqsStartDocument(mintInputID, intDocumentNumber) = False Then Return False

            ' The date is sent as dd.MM.yyyy text.
            If SqsSetItem(mintInputID, QC_DOCDATE, Format(dtDocumentDate, "dd.MM.yyyy")) = False Then Return False

            ' An empty year code is not sent, so the interface keeps its own value.
            If strYearCode <> "" Then
                If SqsSetItem(mintInputID, QC_YEARCODE, strYearCode) = False Then Return False
            End If
            ' An empty period is not sent.
            If strPeriod <> "" Then
                If SqsSetItem(mintInputID, QC_PERIOD, strPeriod) = False Then Return False
            End If

            ' True only when the type, the start and every header item that was sent were
            ' accepted.
            ssStartDocument = True
        Catch ex As Exception

        End Try
        Return ssStartDocument
    End Function

    ''' <summary>
    ''' Fills one row of the current document. Run it once per row after ssStartDocument or
    ''' ssOpenDocument and before ssValidate. Each item is a separate SqsSetRowItem call, and the
    ''' method returns False at the first one the library rejects, leaving the row's earlier items
    ''' set. intRowNumber narrows to the Short row argument, so under VB's default overflow checks a
    ''' value above 32767 throws OverflowException, which is caught and becomes False.
    ''' </summary>
    Public Function ssAddLine(ByVal intRowNumber As Integer, ByVal strDescription As String, ByVal dblValue As Double, ByVal intDPs As Integer, ByVal dblDefaultFXrate As Double, ByVal strNominalCode As String, ByVal strAccount1Code As String, ByVal strAccount2Code As String, ByVal dblUserValue As Double, ByVal strUF1 As String, ByVal strUF2 As String, ByVal strUF3 As String, ByVal dtDueDate As Date, ByVal strTranType As String) As Boolean
        ssAddLine = False
        Try
            ' Nominal, description and value are always written, even when empty.
            If SqsSetRowItem(mintInputID, intRowNumber, QC_NOMINAL, strNominalCode) = False Then Return False
            If SqsSetRowItem(mintInputID, intRowNumber, QC_DESCRIPTION, strDescription) = False Then Return False
            ' Math.Round rounds half to even by default, so with intDPs 0 a value of 2.5 becomes 2
            ' and 3.5 becomes 4. The rounded Double reaches the String parameter through VB's
            ' implicit conversion, which uses the current culture. An intDPs outside 0 to 15 makes
            ' Math.Round throw, and that also ends as False.
            If SqsSetRowItem(mintInputID, intRowNumber, QC_VALUE, Math.Round(dblValue, intDPs)) = False Then Return False
            ' Empty account codes are not sent, so the row keeps whatever the library holds for
            ' those items.
            If strAccount1Code <> "" Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_ACCOUNT, strAccount1Code) = False Then Return False
            End If
            If strAccount2Code <> "" Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_2NDACCOUNT, strAccount2Code) = False Then Return False
            End If
            ' A user value of exactly 0 is never sent, so zero cannot be written this way. Any
            ' other value is rounded to 2 places whatever intDPs says; for example, 7.256 becomes
            ' 7.26.
            If dblUserValue <> 0 Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_USERVALUE, Math.Round(dblUserValue, 2)) = False Then Return False
            End If
            ' The three user fields are pseudo columns, and each is written only when non-empty.
            If strUF1 <> "" Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_USERFIELD1, strUF1) = False Then Return False
            End If
            If strUF2 <> "" Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_USERFIELD2, strUF2) = False Then Return False
            End If
            If strUF3 <> "" Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_USERFIELD3, strUF3) = False Then Return False
            End If
            ' The due date goes on this row, unlike ssUpdateDocument, which always writes row 1.
            ' The Nothing date means none is sent.
            If dtDueDate <> Nothing Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_DUEDATE, Format(dtDueDate, "dd.MM.yyyy")) = False Then Return False
            End If
            ' The transaction type is sent under QC_TRANTYPE (2702) only when non-empty.
            If strTranType <> "" Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_TRANTYPE, strTranType) = False Then Return False
            End If
            'converted values
            If dblDefaultFXrate > 0 Then
                ' Both converted values use the
                ' same rate and the same intDPs as the base value. For example, 200 at rate 1.5
                ' with two places gives 300 in each. A rate of zero or below leaves both items
                ' unset here.
                If SqsSetRowItem(mintInputID, intRowNumber, QC_NOMCURRENCY, Math.Round((dblValue * dblDefaultFXrate), intDPs)) = False Then Return False
                If SqsSetRowItem(mintInputID, intRowNumber, QC_ACCCURRENCY, Math.Round((dblValue * dblDefaultFXrate), intDPs)) = False Then Return False
            End If

            ' True only when every item that was sent for the row was accepted.
            ssAddLine = True
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Runs full validation (VALIDATE_ALL) on the current document and returns the library's error
    ''' text, or an empty string. Both branches act the same way: whatever SqsValidate returns, the
    ''' text is fetched only when SqsGetErrorNumber is non-zero, which VB reads as True. An empty
    ''' result therefore means no error number was pending, so callers test for an empty string
    ''' rather than a flag. An exception also yields an empty string.
    ''' </summary>
    Public Function ssValidate() As String
        ssValidate = ""
        Try
            If SqsValidate(mintInputID, VALIDATE_ALL) Then
                If SqsGetErrorNumber() Then
                    Return SqsGetVBErrorText()
                End If
            Else
                If SqsGetErrorNumber() Then
                    Return SqsGetVBErrorText()
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Posts the current document. On success it returns the type in mstrDocType, a dot and the
    ''' number the library reports, so type INV and number 1234 give "INV.1234"; the &amp; operator
    ''' converts the Integer to text. A False from SqsPost, or an exception, returns an empty
    ''' string, and no error text is read here, so ssGetVBErrorText is the way to see why.
    ''' </summary>
    Public Function ssPost() As String
        ssPost = ""
        Try
            If (SqsPost(mintInputID)) Then
                Return mstrDocType & "." & SqsGetPostedDocumentNumber(mintInputID)
            End If

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Deletes the stored document given by type and number through mintInputID, so ssStartInput
    ''' must have run. It returns the library's result, and False on an exception.
    ''' </summary>
    Public Function ssDeleteDocument(ByVal strDoctype As String, ByVal intDocNum As Integer) As Boolean
        ssDeleteDocument = False
        Try
            If (SqsDeleteDocument(mintInputID, strDoctype, intDocNum)) Then ssDeleteDocument = True

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Copies the document strDoctype/intDocNum into strNewDocType under the same number intDocNum,
    ''' with ReverseValues True. On success it returns the new type, a dot and the number from
    ''' SqsGetPostedDocumentNumber; for example, source INV 17 and new type CRN give "CRN." followed
    ''' by that number. A rejected copy or an exception gives an empty string.
    ''' </summary>
    Public Function ssReverseDocument(ByVal strDoctype As String, ByVal intDocNum As Integer, ByVal strNewDocType As String) As String
        ssReverseDocument = ""
        Try
            If (SqsCopyDocument(mintInputID, strNewDocType, intDocNum, strDoctype, intDocNum, True)) Then
                Return strNewDocType & "." & SqsGetPostedDocumentNumber(mintInputID)
            End If

        Catch ex As Exception
        End Try
    End Function
    '************************ END DOCUMENT FUNCTIONS *********************************

    '********************************* ACCOUNT FUNCTIONS *****************************
    Public Function ssOpenAccount() As Integer
        ' Opens an account handle on mintDBID, so ssConnect must run first. The handle replaces
        ' mintAccountID and is returned, and an exception leaves 0.
        mintAccountID = 0
        Try
            mintAccountID = SqsOpenAccount(mintDBID)
        Catch ex As Exception
        End Try
        Return mintAccountID
    End Function

    ''' <summary>
    ''' Loads the account for this ledger and account code into the handle. The set and update
    ''' methods that follow then act on this record.
    ''' </summary>
    Public Function ssGetAccount(ByVal strLedger As String, ByVal strAccount As String) As Boolean
        ssGetAccount = False
        Try
            ssGetAccount = SqsGetAccount(mintAccountID, strLedger, strAccount)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Creates a new account record in the handle for this ledger and code. Its items are then
    ''' filled by the set methods and written by ssUpdateAccount.
    ''' </summary>
    Public Function ssNewAccount(ByVal strLedger As String, ByVal strAccount As String) As Boolean
        ssNewAccount = False
        Try
            ssNewAccount = SqsNewAccount(mintAccountID, strLedger, strAccount)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Writes the basic items of the record in the account handle. The title is always sent, even
    ''' when empty. strInputAllowed and strCurrency are sent only when non-empty. Detail status and
    ''' external allocation are sent with their defaults O and N unless the caller passes an empty
    ''' string. The method returns False at the first item the library rejects.
    ''' </summary>
    Public Function ssSetAccountBasicItems(ByVal strTitle As String, Optional ByVal strInputAllowed As String = "", Optional ByVal strCurrency As String = "", Optional ByVal shtAccess As Short = 3, Optional ByVal strDetailStatus As String = "O", Optional ByVal strExternalAlloc As String = "N") As Boolean
        ssSetAccountBasicItems = False
        Try
            If SqsSetAccountItem(mintAccountID, QC_TITLE, strTitle) = False Then Return False
            If strInputAllowed <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_INPUTALLOWED, strInputAllowed) = False Then Return False
            End If
            If strCurrency <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_CURRENCY, strCurrency) = False Then Return False
            End If
            ' 3 is treated as leave unchanged, so passing 3 explicitly also sends nothing. Any
            ' other value goes as text; for example, 1 is sent as "1".
            If shtAccess <> 3 Then
                If SqsSetAccountItem(mintAccountID, QC_ACCESS, shtAccess.ToString) = False Then Return False
            End If
            If strDetailStatus <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_DETAILSTATUS, strDetailStatus) = False Then Return False
            End If
            If strExternalAlloc <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_EXTERNALALLOC, strExternalAlloc) = False Then Return False
            End If
            ' True only when every item that was sent was accepted. An exception leaves the preset
            ' False.
            Return True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Writes the address items of the record in the account handle. Name, first address line and
    ''' post town are always sent. The address format and tax country default to GB and are sent
    ''' unless the caller passes an empty string. Every other item is sent only when non-empty. The
    ''' method returns False at the first item the library rejects, without undoing earlier ones.
    ''' </summary>
    Public Function ssSetAccountAddressItems(ByVal strAddressName As String, ByVal strADDRESS1 As String, ByVal strPostTown As String, Optional ByVal strAddressFormat As String = "GB", Optional ByVal strPrename As String = "", Optional ByVal strAddress2 As String = "", Optional ByVal strAddress3 As String = "", Optional ByVal strCounty As String = "", Optional ByVal strCountry As String = "", Optional ByVal strPostCode1 As String = "", Optional ByVal strPostCode2 As String = "", Optional ByVal strContact As String = "", Optional ByVal strSalutation As String = "", Optional ByVal strTaxCtryCode As String = "GB", Optional ByVal strTaxNumber As String = "", Optional ByVal strPhone As String = "", Optional ByVal strEmail As String = "", Optional ByVal strFax As String = "") As Boolean
        ssSetAccountAddressItems = False
        Try
            If SqsSetAccountItem(mintAccountID, QC_ADDRESSNAME, strAddressName) = False Then Return False
            If SqsSetAccountItem(mintAccountID, QC_ADDRESS1, strADDRESS1) = False Then Return False
            ' The post town is upper-cased before sending; for example, "york" is stored as
            ' "YORK".
            If SqsSetAccountItem(mintAccountID, QC_POSTTOWN, UCase(strPostTown)) = False Then Return False


            ' The GB default is sent on every call that leaves this argument out, so it overwrites
            ' an existing format on a loaded account.
            If strAddressFormat <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_ADDRESSFORMAT, strAddressFormat) = False Then Return False
            End If
            If strPrename <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_PRENAME, strPrename) = False Then Return False
            End If
            If strAddress2 <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_ADDRESS2, strAddress2) = False Then Return False
            End If
            If strAddress3 <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_ADDRESS3, strAddress3) = False Then Return False
            End If
            If strCounty <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_COUNTY, strCounty) = False Then Return False
            End If
            If strCountry <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_COUNTRY, strCountry) = False Then Return False
            End If
            If strPostCode1 <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_POSTCODE1, strPostCode1) = False Then Return False
            End If
            If strPostCode2 <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_POSTCODE2, strPostCode2) = False Then Return False
            End If
            If strContact <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_CONTACT, strContact) = False Then Return False
            End If
            If strSalutation <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_SALUTATION, strSalutation) = False Then Return False
            End If
            ' The tax country code also defaults to GB and is sent unless it is empty.
            If strTaxCtryCode <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_TAXCTRYCODE, strTaxCtryCode) = False Then Return False
            End If
            If strTaxNumber <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_TAXNUMBER, strTaxNumber) = False Then Return False
            End If
            If strPhone <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_TELEPHONE, strPhone) = False Then Return False
            End If
            If strFax <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_FAXNO, strFax) = False Then Return False
            End If
            ' True only when every item that was sent was accepted.
            Return True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Writes the record held in the account handle after the get or new call and the set methods.
    ''' It returns the library's result, and False on an exception.
    ''' </summary>
    Public Function ssUpdateAccount() As Boolean
        ssUpdateAccount = False
        Try
            ssUpdateAccount = SqsUpdateAccount(mintAccountID)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Closes the account handle and returns the library's result. mintAccountID keeps its old
    ''' value afterwards, and ssOpenAccount replaces it.
    ''' </summary>
    Public Function ssCloseAccount() As Boolean
        ssCloseAccount = False
        Try
            ssCloseAccount = SqsCloseAccount(mintAccountID)
        Catch ex As Exception
        End Try
    End Function
    '******************************** END ACCOUNT FUNCTIONS **************************

    '********************************** ALLOCATION FUNCTIONS *************************
    Public Function ssStartAlloc() As Integer
        ' Opens an allocation handle on mintDBID. It replaces mintAllocID and is returned, and an
        ' exception leaves 0.
        mintAllocID = 0
        Try
            mintAllocID = SqsAllocOpen(mintDBID)
        Catch ex As Exception
        End Try
        Return mintAllocID
    End Function

    ''' <summary>
    ''' The parameters have no As clause, so they are Object, and CStr turns each into the String
    ''' the library needs. OrderBy is always sent empty. The -1 preset is replaced by the library's
    ''' result straight away. With no Try block here, an exception from the DLL reaches the caller.
    ''' </summary>
    Public Function ssAllocSelectDetails(ByVal strNom, ByVal strAcc, ByVal strCriteria) As Short
        ssAllocSelectDetails = -1
        ssAllocSelectDetails = SqsAllocSelectDetails(mintAllocID, CStr(strNom), CStr(strAcc), CStr(strCriteria), "")
    End Function

    ''' <summary>
    ''' Marks row r of the selection made through mintAllocID, always with Allocate True. There is
    ''' no Try block, so exceptions reach the caller.
    ''' </summary>
    Public Function ssAllocateRow(ByVal r As Short) As Boolean
        ssAllocateRow = False
        ssAllocateRow = SqsAllocateRow(mintAllocID, r, True)
    End Function

    ''' <summary>
    ''' Commits the rows marked through mintAllocID and returns the library's result, with no Try
    ''' block.
    ''' </summary>
    Public Function ssAllocPost() As Boolean
        ssAllocPost = False
        ssAllocPost = SqsAllocPost(mintAllocID)
    End Function

    ''' <summary>
    ''' Closes the allocation handle. mintAllocID keeps its old value afterwards, and exceptions
    ''' reach the caller.
    ''' </summary>
    Public Function ssCloseAlloc() As Boolean
        ssCloseAlloc = False
        ssCloseAlloc = SqsAllocClose(mintAllocID)
    End Function

    '******************************** END ALLOCATION FUNCTIONS **************************


    Public Function ssGetVBErrorText() As String
        ' Returns the library's last error text, read through the VBString form, only when
        ' SqsGetErrorNumber is non-zero, and an empty string otherwise. With no Try block, a DLL
        ' exception reaches the caller.
        ssGetVBErrorText = ""
        If SqsGetErrorNumber() Then
            ssGetVBErrorText = SqsGetVBErrorText()
        End If
    End Function
End Class
