Option Strict Off
Option Explicit On 
Imports System.Math
Imports FenbeNix.DotNet.Common

''' <summary>
''' Wraps the DrmExt.dll entry points, keeping one handle each for the database, the document input,
''' the account and the allocation. The input, account and allocation handles are opened from the
''' database handle, and every document call uses the input handle, so ssConnect must come first and
''' ssStartInput must come before any document work.
''' </summary>
Public Class clsDream32

#Region "Private variables"
	''' <summary>
	''' Database handle from ssConnect. It is reset to 0 before connecting and after a disconnect.
	''' </summary>
	Private mintDBID As Integer
	''' <summary>
	''' Input handle used by every document call. Only the latest one is stored.
	''' </summary>
	Private mintInputID As Integer
	''' <summary>
	''' Account handle used by all ssSetAccount*, ssGetAccount, ssNewAccount, ssUpdateAccount and
	''' ssCloseAccount calls.
	''' </summary>
	Private mintAccountID As Integer
	''' <summary>
	''' Allocation handle used by all ssAlloc* calls.
	''' </summary>
	Private mintAllocID As Integer
	''' <summary>
	''' Document type remembered for building the posted reference in ssPost.
	''' </summary>
	Private mstrDocType As String
#End Region

#Region "Public variables"
	''Object handles
	Public SqsDB As Integer
	''' <summary>
	''' The ss* methods never read or write these public handle fields. They keep their own handles
	''' in mintDBID, mintInputID, mintAccountID and mintAllocID. A caller that wants a handle from
	''' this class should take it from the return value of ssConnect, ssStartInput, ssOpenAccount or
	''' ssStartAlloc.
	''' </summary>
	Public SqsInput As Integer
	Public SqsAccount As Integer
	''' <summary>
	''' The currency-rate and order Declares below take handles of these two kinds as their first
	''' argument. No ss* method in this class calls those Declares, so any value stored here is set
	''' and used only by callers.
	''' </summary>
	Public SqsCurrencyRates As Integer
	Public SqsPOrder As Integer

	''' <summary>
	''' Query and view identifiers. They are not used by the methods of this class.
	''' </summary>
	Public Const QT_ABAL As Short = 1001
	''' <summary>
	''' Identifiers are Short so they can go straight into the Short parameters of the Declares. The
	''' numbers mostly rise from 1001 but have gaps, and some are out of order: QT_MENTITY, 1131, is
	''' declared after 1137. Check a new value against the whole list, not just the last entry.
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
	Public Const QT_MKEYS As Short = 1022
	Public Const QT_LEDGER As Short = 1023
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
	Public Const QT_TBSEL As Short = 1043
	Public Const QT_SUBCONTRACT As Short = 1044
	Public Const QT_USERGROUPMENU As Short = 1046
	Public Const QT_MKEYVALUES As Short = 1047
	Public Const QT_PERBAL As Short = 1050
	Public Const QT_KEYTITLES As Short = 1051
	Public Const QT_V_NOMKEYS As Short = 1052
	Public Const QT_V_ACCTKEYS As Short = 1053
	Public Const QT_UGACCESS As Short = 1056
	Public Const QT_HIERROOTS As Short = 1057
	Public Const QT_HIERARCHY As Short = 1058
	Public Const QT_QRCOLUMN As Short = 1059
	Public Const QT_REPORT As Short = 1060
	Public Const QT_KEYLIST As Short = 1061
	Public Const QT_KEYLISTKEY As Short = 1062
	Public Const QT_UDIELEMENT As Short = 1063
	Public Const QT_UDIJNLFMT As Short = 1064
	Public Const QT_UDOELEMENT As Short = 1065
	''' <summary>
	''' The QV_ names draw from the same number sequence as the QT_ names. Values 1067 to 1072 fall
	''' between QT_UDOELEMENT and QT_DOCTYPEFORMS, so one range serves both prefixes.
	''' </summary>
	Public Const QV_NOMALLOC As Short = 1067
	Public Const QV_ACCALLOC As Short = 1068
	Public Const QV_NOMRECON As Short = 1069
	Public Const QV_ACCRECON As Short = 1070
	Public Const QV_NOMBANK As Short = 1071
	Public Const QV_ACCBANK As Short = 1072
	Public Const QT_DOCTYPEFORMS As Short = 1073
	Public Const QT_COMPANY As Short = 1074
	Public Const QT_COMPANYSEC As Short = 1075
	Public Const QT_TABLEACCESS As Short = 1081
	Public Const QT_DBACCESS As Short = 1083
	Public Const QT_L3BAL As Short = 1084
	Public Const QT_L3PBAL As Short = 1085
	Public Const QT_DUPLICATES As Short = 1086
	Public Const QT_MORDERS As Short = 1090
	Public Const QT_DORDERS As Short = 1091
	Public Const QT_PRODUCTS As Short = 1092
	Public Const QT_PARAMSTRINGS As Short = 1093
	Public Const QT_LINKS As Short = 1094
	Public Const QT_PRODUCTLINKS As Short = 1095
	Public Const QV_PRINTORDER As Short = 1096
	Public Const QT_LOCATIONS As Short = 1103
	Public Const QT_ATTACHMENTS As Short = 1104
	Public Const QT_SEARCHKEYS As Short = 1105
	Public Const QT_AUDIT As Short = 1106
	Public Const QT_AUDITCONFIG As Short = 1107
	Public Const QT_CUSTOMCOLUMN As Short = 1108
	Public Const QT_PRODKEYS As Short = 1109
	Public Const QT_DOCTYPEMAP As Short = 1110
	Public Const QT_MALLOCATION As Short = 1112
	Public Const QT_UDICOMPANY As Short = 1113
	Public Const QT_MENUITEM As Short = 1114
	Public Const QT_XACCRECS As Short = 1115
	Public Const QV_XCOMPANY_DETAILS As Short = 1116
	Public Const QT_DEPNRULE As Short = 1117
	Public Const QT_ASSETACCOUNT As Short = 1118
	Public Const QT_NOMANALYSIS As Short = 1119
	Public Const QT_DDOCUMENT As Short = 1123
	Public Const QT_TRANTYPE As Short = 1124
	Public Const QT_PRODUCTGROUP As Short = 1125
	Public Const QT_UOM As Short = 1126
	Public Const QT_CONTRACT As Short = 1127
	Public Const QT_AGREEMENT As Short = 1128
	Public Const QT_AUTHORISATION As Short = 1129
	Public Const QT_UDIFUNCTIONS As Short = 1130
	Public Const QV_COMMIT_INCREASE As Short = 1132
	Public Const QV_COMMIT_DECREASE_MATCH As Short = 1133
	Public Const QV_COMMIT_DECREASE_COMPLETE As Short = 1134
	Public Const QV_LBAL_L3PBAL As Short = 1135
	Public Const QV_LBAL_LLUNION As Short = 1136
	Public Const QT_MBALANCE As Short = 1137
	Public Const QT_MENTITY As Short = 1131
	Public Const QT_DENTITY As Short = 1138
	Public Const QT_MEVENTCONFIG As Short = 1140
	Public Const QT_DEVENTCONFIG As Short = 1141
	Public Const QT_MEVENT As Short = 1142
	Public Const QT_DEVENT As Short = 1143
	Public Const QT_PARAMXML As Short = 1144
	Public Const QT_CIS As Short = 1145
	Public Const QT_ENTITYREQUIRED As Short = 1146
	Public Const QT_MDIARYCONFIG As Short = 1147
	Public Const QT_DDIARY As Short = 1148
	Public Const QT_USERSELGROUP As Short = 1149
	''' <summary>
	''' Numbering jumps from the 1140s to 1201 and runs to 1209. No QT_ entry falls in that block.
	''' </summary>
	Public Const QV_COMMIT_DETAILS As Short = 1201
	Public Const QV_COMMIT_VALUE As Short = 1202
	Public Const QV_COMMIT_NOMVALUE As Short = 1203
	Public Const QV_COMMIT_ACCVALUE As Short = 1204
	Public Const QV_COMMIT_NOMCHECK As Short = 1205
	Public Const QV_COMMIT_ACCCHECK As Short = 1206
	Public Const QV_ALLOC_TOTAL_BYREFNO As Short = 1207
	Public Const QV_ALLOC_TOTAL_BYALLOC As Short = 1208
	Public Const QV_DETAIL_NOALLOC_BYREFNO As Short = 1209
	''' <summary>
	''' Item identifiers passed as ItemID to the Set/Get item calls.
	''' </summary>
	Public Const QC_ACCCURRENCY As Short = 2001
	''' <summary>
	''' Nothing in the Declares ties an item ID to one kind of call. Any of these Short values can
	''' be passed to a document, row, account or allocation item call. Sent by
	''' ssSetAccountBasicItems as the decimal text of a Short, so an access of 1 goes out as "1".
	''' </summary>
	Public Const QC_ACCESS As Short = 2002
	''' <summary>
	''' ssAddLine sets this row item from strAccount1Code, and only when that code is non-empty.
	''' </summary>
	Public Const QC_ACCOUNT As Short = 2003
	Public Const QC_ACCOUNTNUMBER As Short = 2004
	Public Const QC_ACCOUNTRANGE As Short = 2005
	Public Const QC_ACCOUNTTYPE As Short = 2006
    ''' <summary>
    ''' Its value is 2244, out of step with the 2007 to 2010 address items around it.
    ''' ssSetAccountAddressItems sends it with "GB" unless the caller passes an empty string.
    ''' </summary>
    Public Const QC_ADDRESSFORMAT As Short = 2244
    ''' <summary>
    ''' This is the first of the three address items that ssSetAccountAddressItems always sends,
    ''' empty or not. The other two are QC_ADDRESS1 and QC_POSTTOWN.
    ''' </summary>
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
	''' <summary>
	''' This is an account item, set by ssSetAccountBasicItems only for a non-empty string. The
	''' document currency is handled separately: ssSetOptions sets it through the
	''' SQSOP_DOCUMENTCURRENCY option, not through an item ID.
	''' </summary>
	Public Const QC_CURRENCY As Short = 2037
	''' <summary>
	''' ssAddLine sends the row description through this ID exactly as given, with no trimming or
	''' length check on this side.
	''' </summary>
	Public Const QC_DESCRIPTION As Short = 2038
	''' <summary>
	''' ssSetAccountBasicItems sends "O" here by default. Only an explicit empty string skips it.
	''' </summary>
	Public Const QC_DETAILSTATUS As Short = 2039
	Public Const QC_DETCOUNT As Short = 2040
	Public Const QC_DISCOUNT As Short = 2041
	Public Const QC_DOCCOUNT As Short = 2042
	Public Const QC_DOCCURRENCY As Short = 2043
	''' <summary>
	''' ssStartDocument sets this header item after SqsStartDocument succeeds, with the date
	''' formatted as dd.MM.yyyy.
	''' </summary>
	Public Const QC_DOCDATE As Short = 2044
	Public Const QC_DOCNUM As Short = 2045
	Public Const QC_DOCTYPE As Short = 2046
	''' <summary>
	''' Two methods use this ID. ssUpdateDocument writes it to row 1 only, and ssAddLine writes it
	''' to the row it is filling. Both format the date the same way and skip the unset Date value.
	''' </summary>
	Public Const QC_DUEDATE As Short = 2047
	Public Const QC_ENDDATE As Short = 2048
	''' <summary>
	''' ssSetAccountBasicItems sends "N" here by default. Only an explicit empty string skips it.
	''' </summary>
	Public Const QC_EXTERNALALLOC As Short = 2049
	Public Const QC_FACTORACCOUNT As Short = 2050
	Public Const QC_FACTORLEDGER As Short = 2051
	''' <summary>
	''' ssSetAccountAddressItems sends strFax through this ID, and only when it is non-empty.
	''' </summary>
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
	''' <summary>
	''' Its value is 2281, far from the numbers of its alphabetical neighbours.
	''' ssSetAccountBasicItems sends it only when strInputAllowed is non-empty, which its default is
	''' not.
	''' </summary>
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
	''' <summary>
	''' ssAddLine sets this together with QC_ACCCURRENCY, and only when the rate is above zero. Both
	''' items receive the same rounded product of value and rate.
	''' </summary>
	Public Const QC_NOMCURRENCY As Short = 2074
	Public Const QC_NODP As Short = 2075
	''' <summary>
	''' This is the first row item ssAddLine sets. If the engine rejects it, ssAddLine returns False
	''' before touching any other item on that row.
	''' </summary>
	Public Const QC_NOMINAL As Short = 2076
	Public Const QC_PARAMKEY As Short = 2077
	Public Const QC_PARAMVALUE As Short = 2078
	Public Const QC_PAYLIST As Short = 2080
	''' <summary>
	''' ssStartDocument sets this last, after the document date and the optional year code, and only
	''' for a non-empty period string.
	''' </summary>
	Public Const QC_PERIOD As Short = 2081
	Public Const QC_PERIODEND As Short = 2082
	Public Const QC_POSTCODE1 As Short = 2083
	Public Const QC_POSTCODE2 As Short = 2084
	''' <summary>
	''' ssSetAccountAddressItems always sends this, after upper-casing the town with UCase.
	''' </summary>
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
    ''' <summary>
    ''' ssSetAccountAddressItems defaults this to "GB", so it is sent on every call unless the
    ''' caller passes an empty string.
    ''' </summary>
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
	''' <summary>
	''' This is the one item ssSetAccountBasicItems always sends. Because it goes first, a rejected
	''' title stops the method before any other item is set.
	''' </summary>
	Public Const QC_TITLE As Short = 2115
	Public Const QC_TOACCOUNT As Short = 2116
    Public Const QC_TOITEM As Short = 2117
    Public Const QC_TRANSDATE As Short = 2118
	Public Const QC_TRANSTYPE As Short = 2119
	Public Const QC_TURNOVER As Short = 2120
	Public Const QC_TYPE As Short = 2121
	Public Const QC_USERID As Short = 2122
	Public Const QC_USERREF As Short = 2123
	''' <summary>
	''' ssAddLine rounds this to 2 places and skips it entirely when dblUserValue is exactly 0.
	''' </summary>
	Public Const QC_USERVALUE As Short = 2124
	''' <summary>
	''' ssAddLine sends the line value here after Round to intDPs places. With intDPs 2, 19.999 goes
	''' out as "20".
	''' </summary>
	Public Const QC_VALUE As Short = 2125
	Public Const QC_XACCOUNT As Short = 2126
	Public Const QC_XLEDGER As Short = 2127
	''' <summary>
	''' ssStartDocument sets this after the document date, and only for a non-empty year code.
	''' </summary>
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
	Public Const QC_RETMETHOD As Short = 2161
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
	Public Const QC_DTUSER1 As Short = 2275
	Public Const QC_DTUSER2 As Short = 2276
	Public Const QC_DTUSER3 As Short = 2277
	''' <summary>
	''' ssAddLine maps strUF1, strUF2 and strUF3 to these three consecutive IDs, 2278 to 2280. They
	''' are different IDs from QC_DTUSER1 to 3 and QC_USERVALUEFIELD1 to 4.
	''' </summary>
	Public Const QC_USERFIELD1 As Short = 2278
	Public Const QC_USERFIELD2 As Short = 2279
	Public Const QC_USERFIELD3 As Short = 2280
	Public Const QC_STRLEN As Short = 2282
	Public Const QC_LEDGERL3TYPE As Short = 2350
	Public Const QC_2NDLEDGER As Short = 2351
	''' <summary>
	''' ssAddLine sends strAccount2Code through this ID, which has the same value as QC_L3ACCOUNT.
	''' </summary>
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
	Public Const QC_PARAMINTEGER As Short = 2420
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
    ''' These are aliases: QC_L3LEDGER, QC_L3ACCOUNT and QC_L3CURRENCY have the same values as
    ''' QC_2NDLEDGER, QC_2NDACCOUNT and QC_2NDCURRENCY, so either name selects the same item.
    ''' </summary>
    Public Const QC_L3LEDGER As Short = 2351
	Public Const QC_L3ACCOUNT As Short = 2352
	Public Const QC_L3CURRENCY As Short = 2358
	''' <summary>
	''' ssAddLine uses this item, 2702, for the row transaction type. QT_TRANTYPE (1124) has a
	''' similar name but is a different identifier, so the two must not be swapped.
	''' </summary>
	Public Const QC_TRANTYPE As Short = 2702
	''' <summary>
	''' Values from 5001 to 5054 form their own block. The list then returns to 2451, 2452 and 2475.
	''' </summary>
	Public Const QC_ACCOUNTCUR As Short = 5001
	Public Const QC_NOMINALCUR As Short = 5002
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
	Public Const QC_2NDLEDGERTYPE As Short = 5021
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
	Public Const QC_COMMITMENTPERIOD As Short = 2451
	Public Const QC_COMMITMENTYEAR As Short = 2452
    ''' <summary>
    ''' ssSetAccountAddressItems sends strEmail through this ID, and only when strEmail is
    ''' non-empty.
    ''' </summary>
    Public Const QC_EMAILADDRESS As Short = 2475
	''' <summary>
	''' From here the values run consecutively from 2654 to 2685, then 2686, then 2693 to 2696.
	''' </summary>
	Public Const QC_INT1 As Short = 2654
	Public Const QC_INT2 As Short = 2655
	Public Const QC_INT3 As Short = 2656
	Public Const QC_INT4 As Short = 2657
	Public Const QC_FLOAT1 As Short = 2658
	Public Const QC_FLOAT2 As Short = 2659
	Public Const QC_FLOAT3 As Short = 2660
	Public Const QC_FLOAT4 As Short = 2661
	Public Const QC_DATE1 As Short = 2662
	Public Const QC_DATE2 As Short = 2663
	Public Const QC_DATE3 As Short = 2664
	Public Const QC_DATE4 As Short = 2665
	Public Const QC_CHAR1_1 As Short = 2666
	Public Const QC_CHAR1_2 As Short = 2667
	Public Const QC_CHAR1_3 As Short = 2668
	Public Const QC_CHAR1_4 As Short = 2669
	Public Const QC_CHAR1_5 As Short = 2670
	Public Const QC_CHAR1_6 As Short = 2671
	Public Const QC_CHAR1_7 As Short = 2672
	Public Const QC_CHAR1_8 As Short = 2673
	Public Const QC_CHAR16_1 As Short = 2674
	Public Const QC_CHAR16_2 As Short = 2675
	Public Const QC_CHAR16_3 As Short = 2676
	Public Const QC_CHAR16_4 As Short = 2677
	Public Const QC_CHAR16_5 As Short = 2678
	Public Const QC_CHAR16_6 As Short = 2679
	Public Const QC_CHAR16_7 As Short = 2680
	Public Const QC_CHAR16_8 As Short = 2681
	Public Const QC_CHAR80_1 As Short = 2682
	Public Const QC_CHAR80_2 As Short = 2683
	Public Const QC_CHAR254_1 As Short = 2684
	Public Const QC_CHAR254_2 As Short = 2685
	Public Const QC_ENTITYKEY As Short = 2686
	Public Const QC_USERVALUEFIELD1 As Short = 2693
	Public Const QC_USERVALUEFIELD2 As Short = 2694
	Public Const QC_USERVALUEFIELD3 As Short = 2695
	Public Const QC_USERVALUEFIELD4 As Short = 2696

    ''' <summary>
    ''' Each SQSOP option number is followed by the values it accepts. Values restart at 0 for every
    ''' option, so the same number means different things depending on which option it is passed
    ''' with. SQSOP_DATES takes bit flags (1, 2, 4, 8) that can be combined.
    ''' </summary>
    Public Const SQSOP_ERRORS As Short = 1
    Public Const SQSOP_SHOWERRORS As Short = 0
    Public Const SQSOP_REPORTTERRORS As Short = 1
    Public Const SQSOP_DONTSHOWERRORS As Short = 2
    ''' <summary>
    ''' ssSetOptions always sets this option to SQSOP_SUPPRESSWARNINGS (1), whatever the caller asks
    ''' for.
    ''' </summary>
    Public Const SQSOP_WARNINGS As Short = 2
    Public Const SQSOP_SHOWWARNINGS As Short = 0
    Public Const SQSOP_SUPPRESSWARNINGS As Short = 1
    Public Const SQSOP_REPORTWARNINGS As Short = 2
    ''' <summary>
    ''' ssSetOptions always sets this option to SQSOP_SUPPRESSDISCOUNTS (1).
    ''' </summary>
    Public Const SQSOP_DISCOUNTS As Short = 3
    Public Const SQSOP_SHOWDISCOUNTS As Short = 0
    Public Const SQSOP_SUPPRESSDISCOUNTS As Short = 1
    ''' <summary>
    ''' ssSetOptions always sets this option to SQSOP_CURRENCIESENTERED (2).
    ''' </summary>
    Public Const SQSOP_CURRENCIES As Short = 4
    Public Const SQSOP_SHOWCURRENCIES As Short = 0
    Public Const SQSOP_SUPPRESSCURRENCIES As Short = 1
    Public Const SQSOP_CURRENCIESENTERED As Short = 2
    ''' <summary>
    ''' The values for this option are 0, 1, 2, 4 and 5, with no 3. ssSetOptions does not set this
    ''' option, so the post target stays as the input handle already has it.
    ''' </summary>
    Public Const SQSOP_POST As Short = 5
    Public Const SQSOP_TO_BOOKS As Short = 0
    Public Const SQSOP_TO_HOLD As Short = 1
    Public Const SQSOP_TO_REGISTER As Short = 2
    Public Const SQSOP_TO_BOOKS_OR_HOLD As Short = 4
    Public Const SQSOP_TO_TEMPLATE As Short = 5
    ''' <summary>
    ''' ssSetOptions sets this option to SQSOP_DATE_INI (0).
    ''' </summary>
    Public Const SQSOP_DATE_FORMAT As Short = 6
    Public Const SQSOP_DATE_INI As Short = 0
    Public Const SQSOP_DATE_DB As Short = 1
    Public Const SQSOP_DATE_DEFINED As Short = 2
    ''' <summary>
    ''' ssSetOptions sets this option in two separate calls: first 11 (period end, today and period
    ''' start together), then 4. It does not send one combined call with 15.
    ''' </summary>
    Public Const SQSOP_DATES As Short = 7
    ''' <summary>
    ''' The value 0 has none of the 1, 2, 4 or 8 flag bits set.
    ''' </summary>
    Public Const SQSOP_CHECK_ALL_DATES As Short = 0
    Public Const SQSOP_AFTER_PERIOD_END As Short = 1
    Public Const SQSOP_AFTER_TODAY As Short = 2
    Public Const SQSOP_BEFORE_OLD_DAYS As Short = 4
    Public Const SQSOP_BEFORE_PERIOD_START As Short = 8
    ''' <summary>
    ''' ssSetOptions always sets this option to SQSOP_SUPPRESSLISTS (1).
    ''' </summary>
    Public Const SQSOP_LISTS As Short = 8
    Public Const SQSOP_SHOWLISTS As Short = 0
    Public Const SQSOP_SUPPRESSLISTS As Short = 1
    Public Const SQSOP_MASTERS As Short = 9
    Public Const SQSOP_ADDMASTERS As Short = 0
    Public Const SQSOP_ADDNOMINALS As Short = 1
    Public Const SQSOP_ADDACCOUNTS As Short = 2
    Public Const SQSOP_NOMASTERS As Short = 3
    Public Const SQSOP_TAXDATES As Short = 10
    Public Const SQSOP_VALIDTAXDATES As Short = 0
    Public Const SQSOP_INVALIDTAXDATES As Short = 1
    Public Const SQSOP_SIGNREVERSAL As Short = 11
    Public Const SQSOP_DOSIGNREVERSAL As Short = 0
    Public Const SQSOP_IGNORESIGNREVERSAL As Short = 1
    ''' <summary>
    ''' ssSetOptions uses SQSOP_SETCURRENCY (2) with the currency code as the option string, or
    ''' SQSOP_NOCURRENCY (3) with an empty string. The other two values are never chosen there.
    ''' </summary>
    Public Const SQSOP_DOCUMENTCURRENCY As Short = 12
    Public Const SQSOP_FIRSTLINECURRENCY As Short = 0
    Public Const SQSOP_DOCTYPECURRENCY As Short = 1
    Public Const SQSOP_SETCURRENCY As Short = 2
    Public Const SQSOP_NOCURRENCY As Short = 3
    Public Const SQSOP_REVERSE_POSTING As Short = 13
    Public Const SQSOP_DONTREVERSE As Short = 0
    Public Const SQSOP_DOREVERSE As Short = 1
    Public Const SQSOP_REVERSEANDALLOCATE As Short = 2
    ''' <summary>
    ''' ssSetOptions picks SQSOP_SUPPRESSXREF (1) or SQSOP_SHOWXREF (0) from its Boolean argument.
    ''' SQSOP_NOXREF (2) is never sent by that method.
    ''' </summary>
    Public Const SQSOP_XREF As Short = 14
    Public Const SQSOP_SHOWXREF As Short = 0
    Public Const SQSOP_SUPPRESSXREF As Short = 1
    Public Const SQSOP_NOXREF As Short = 2
    Public Const SQSOP_SOURCE As Short = 15
    Public Const SQSOP_FROM_BOOKS As Short = 0
    Public Const SQSOP_FROM_HOLD As Short = 1
    Public Const SQSOP_FROM_REGISTER As Short = 2
    Public Const SQSOP_BASE_ROW As Short = 16
    Public Const SQSOP_BASE_ONE As Short = 0
    Public Const SQSOP_BASE_ZERO As Short = 1
    ''' <summary>
    ''' ssSetOptions sends SQSOP_ALLOW_CLOSED_PERIODS (0) for this option.
    ''' </summary>
    Public Const SQSOP_CLOSED_PERIODS As Short = 17
    Public Const SQSOP_ALLOW_CLOSED_PERIODS As Short = 0
    Public Const SQSOP_DONT_ALLOW_CLOSED As Short = 1
    Public Const SQSOP_EXISTING_DOCUMENT As Short = 18
    Public Const SQSOP_SET_ALTERNATE As Short = 0
    Public Const SQSOP_DONT_SET_ALTERNATE As Short = 1
    Public Const SQSOP_TEMPLATE As Short = 19
    Public Const SQSOP_USE_TEMPLATE As Short = 0
    Public Const SQSOP_DONT_USE_TEMPLATE As Short = 1
    Public Const SQSOP_TAXSTATUS As Short = 20
    Public Const SQSOP_VALIDTAXSTATUS As Short = 0
    Public Const SQSOP_INVALIDTAXSTATUS As Short = 1
    Public Const SQSOP_ALTHOMEVALUES As Short = 21
    Public Const SQSOP_SETALTHOME As Short = 0
    Public Const SQSOP_DONTSETALTHOME As Short = 1
    Public Const SQSOP_SETPRODUCTINFO As Short = 22
    Public Const SQSOP_SPI_OVERWRITE As Short = 0
    Public Const SQSOP_SPI_RETAIN As Short = 1
    Public Const SQSOP_SHOWSUPPLIERLIST As Short = 23
    Public Const SQSOP_SSL_USEDEFAULT As Short = 0
    Public Const SQSOP_SSL_SHOWLIST As Short = 1
    Public Const SQSOP_DEFINEDSUPPLIERS As Short = 24
    Public Const SQSOP_DS_FORCEDEFINED As Short = 0
    Public Const SQSOP_DS_ALLOWUNDEFINED As Short = 1
    Public Const SQSOP_EMPTYDELIVERYDATES As Short = 25
    Public Const SQSOP_EDD_SETTOORDERDATE As Short = 0
    Public Const SQSOP_EDD_LEAVEEMPTY As Short = 1
    Public Const SQSOP_CHECKDELIVERYDATES As Short = 26
    Public Const SQSOP_CDD_CHECKALLDATES As Short = 0
    Public Const SQSOP_CDD_BEFORETODAY As Short = 1
    Public Const SQSOP_CREATEROWSTATUS As Short = 27
    Public Const SQSOP_CRS_OPENONLY As Short = 0
    Public Const SQSOP_CRS_ALLOWANYSTATUS As Short = 1
    Public Const SQSOP_TAXTURNOVERCURRENCY As Short = 28
    Public Const SQSOP_TTC_ACCEPTASENTERED As Short = 0
    Public Const SQSOP_TTC_CONVERTTOHOME As Short = 1
    Public Const SQSOP_TTC_CONVERTTOALTHOME As Short = 2
    Public Const SQSOP_SETCOMMITMENTPERIOD As Short = 29
    Public Const SQSOP_SCP_DELIVERYDATE As Short = 0
    Public Const SQSOP_SCP_ALLOWTOBESET As Short = 1
    Public Const SQSOP_INVOICEORDERSTATUS As Short = 30
    Public Const SQSOP_IOS_RECEIVEDORPARTIAL As Short = 0
    Public Const SQSOP_IOS_DEFINED As Short = 1
    Public Const SQSOP_ORDERINVOICESUPPLIERS As Short = 31
    Public Const SQSOP_OIS_CANBEANY As Short = 0
    Public Const SQSOP_OIS_MUSTBEONEOFORDER As Short = 1
    Public Const SQSOP_OIS_MUSTMATCH As Short = 2
    Public Const SQSOP_ORDERINVOICEAUTHID As Short = 32
    Public Const SQSOP_OIA_CANBEANY As Short = 0
    Public Const SQSOP_OIA_MUSTBEONEOFORDER As Short = 1
    Public Const SQSOP_OIA_MUSTMATCH As Short = 2
    Public Const SQSOP_CHECKFORDUPLICATES As Short = 33
    Public Const SQSOP_CFD_CHECK As Short = 0
    Public Const SQSOP_CFD_DONTCHECK As Short = 1
    Public Const SQSOP_CFD_CHECK_WITH_ERROR As Short = 2
    Public Const SQSOP_UPDATECURRENCYRATE As Short = 34
    Public Const SQSOP_UCR_USEDEFAULT As Short = 0
    Public Const SQSOP_UCR_BATCHUPDATE As Short = 1
    Public Const SQSOP_UCR_SETCURRENCYRATE As Short = 2
    Public Const SQSOP_NEWDETAILDISCOUNT As Short = 35
    Public Const SQSOP_NDD_OVERWRITE As Short = 0
    Public Const SQSOP_NDD_LEAVEIT As Short = 1
    Public Const SQSOP_AUTOCALCTAXTURNOVER As Short = 36
    Public Const SQSOP_ACTT_CALCULATE As Short = 0
    Public Const SQSOP_ACTT_DONTCALCULATE As Short = 1
    Public Const SQSOP_APPLYRECEIVINGTOLERANCES As Short = 37
    Public Const SQSOP_ART_MANDATORY As Short = 0
    Public Const SQSOP_ART_WARNING As Short = 1
    Public Const SQSOP_ART_NONE As Short = 2
    Public Const SQSOP_APPLYMATCHINGTOLERANCES As Short = 38
    Public Const SQSOP_AMT_MANDATORY As Short = 0
    Public Const SQSOP_AMT_WARNING As Short = 1
    Public Const SQSOP_AMT_NONE As Short = 2
    Public Const SQSOP_ALLOWPARTIALRECEIPTS As Short = 39
    Public Const SQSOP_APR_DONTALLOW As Short = 0
    Public Const SQSOP_APR_ALLOWPROMPT As Short = 1
    Public Const SQSOP_APR_ALLOWNOPROMPT As Short = 2
    Public Const SQSOP_MATCHORDERPROCESSING As Short = 40
    Public Const SQSOP_MOP_NONE As Short = 0
    Public Const SQSOP_MOP_RECEIVE As Short = 1
    Public Const SQSOP_MOP_INVOICE As Short = 2
    Public Const SQSOP_MOP_RECEIVEANDINVOICE As Short = 3
    Public Const SQSOP_MOP_INVOICENORECEIVE As Short = 4
    Public Const SQSOP_REVERSECOMMITMENT As Short = 41
    Public Const SQSOP_RC_REVERSE As Short = 0
    Public Const SQSOP_RC_DONTREVERSE As Short = 1
    ''' <summary>
    ''' Option numbers jump here from 41 to 48.
    ''' </summary>
    Public Const SQSOP_ALLOWMULTIPLESUPPLIERS As Short = 48
    Public Const SQSOP_AMS_NOTALLOWED As Short = 0
    Public Const SQSOP_AMS_ALLOWED As Short = 1
    Public Const SQSOP_ALLOWMULTIPLECONTRACTS As Short = 49
    Public Const SQSOP_AMC_NOTALLOWED As Short = 0
    Public Const SQSOP_AMC_ALLOWED As Short = 1
    Public Const SQSOP_ALLOWMULTIPLEAGREEMENTS As Short = 50
    Public Const SQSOP_AMA_NOTALLOWED As Short = 0
    Public Const SQSOP_AMA_ALLOWED As Short = 1
    Public Const SQSOP_ALLOWMULTIPLEDELIVERYADDRESSES As Short = 51
    Public Const SQSOP_AMDA_NOTALLOWED As Short = 0
    Public Const SQSOP_AMDA_ALLOWED As Short = 1
    Public Const SQSOP_GENERICORDERITEMS As Short = 52
    Public Const SQSOP_GOI_NOTALLOWED As Short = 0
    Public Const SQSOP_GOI_IGNORESUPPCONUSAGE As Short = 1
    Public Const SQSOP_GOI_OBEYSUPPCONUSAGE As Short = 2
    Public Const SQSOP_CONTRACTAGREEMENTUSAGE As Short = 53
    Public Const SQSOP_CAU_ALWAYS As Short = 0
    Public Const SQSOP_CAU_WHENPOSSIBLE As Short = 1
    Public Const SQSOP_CAU_OPTIONAL As Short = 2
    Public Const SQSOP_CAU_NEVER As Short = 3
    Public Const SQSOP_PREFERREDSUPPLIERUSAGE As Short = 54
    Public Const SQSOP_PSU_ALWAYS As Short = 0
    Public Const SQSOP_PSU_WHENPOSSIBLE As Short = 1
    Public Const SQSOP_PSU_OPTIONAL As Short = 2
    Public Const SQSOP_CREATEDOCUMENTSTATUS As Short = 55
    Public Const SQSOP_CDS_OPENORNULL As Short = 0
    Public Const SQSOP_CDS_DEFINED As Short = 1
    Public Const SQSOP_REVERSESOURCEDETAIL As Short = 56
    Public Const SQSOP_RSD_YES As Short = 0
    Public Const SQSOP_RSD_NO As Short = 1
    Public Const SQSOP_MATCHSOURCEOFSOURCE As Short = 57
    Public Const SQSOP_MSS_NO As Short = 0
    Public Const SQSOP_MSS_YES As Short = 1
    Public Const SQSOP_MSS_YESONLY As Short = 2
    ''' <summary>
    ''' Options 58 and 59 are declared one after the other. The three SQSOP_AUTH_ values after them
    ''' are the only values listed for either option.
    ''' </summary>
    Public Const SQSOP_AUTHORISECHANGEDORDERS As Short = 58
    Public Const SQSOP_AUTHORISECHANGEDDOCUMENTS As Short = 59
    Public Const SQSOP_AUTH_DONTRESET As Short = 0
    Public Const SQSOP_AUTH_SETALLTOWAITING As Short = 1
    Public Const SQSOP_AUTH_SETHIGHERTOWAITING As Short = 2
    ''' <summary>
    ''' Option numbers jump here from 59 to 64.
    ''' </summary>
    Public Const SQSOP_ALLOWPARTIALINVOICES As Short = 64
    Public Const SQSOP_API_DONTALLOW As Short = 0
    Public Const SQSOP_API_ALLOWPROMPT As Short = 1
    Public Const SQSOP_API_ALLOWNOPROMPT As Short = 2

    ''' <summary>
    ''' Passed as nOption to SqsValidate and SqsValidateRow.
    ''' </summary>
    Public Const VALIDATE_ALL As Short = 0
    ''' <summary>
    ''' ssValidate passes only VALIDATE_ALL (0). The Declares are public, so a caller that needs one
    ''' of these narrower checks can call SqsValidate or SqsValidateRow directly with the input
    ''' handle.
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
    Public Const VALIDATE_SUPPLIER As Short = 13
    Public Const VALIDATE_PRODUCT As Short = 14
    Public Const VALIDATE_ORDERSTATUS As Short = 15
    Public Const VALIDATE_AUTHID As Short = 16
    Public Const VALIDATE_INVOICE_ADDRESS As Short = 17
    Public Const VALIDATE_DELIVERY_ADDRESS As Short = 18
    Public Const VALIDATE_DELIVERY_DATE As Short = 19
    Public Const VALIDATE_COMMITMENT As Short = 20
    Public Const VALIDATE_DOCNUMBER As Short = 21
    Public Const VALIDATE_ORDNUMBER As Short = 22
    Public Const VALIDATE_COMMITMENT_PERIOD As Short = 23
    Public Const VALIDATE_COMMITMENT_YEAR As Short = 24

#End Region

#Region "API functions"

	''' <summary>
	''' Declare with no Ansi/Unicode modifier marshals strings as ANSI. ByRef String parameters let
	''' the DLL write back into the caller's variable. The DLL is loaded on the first call, so a
	''' missing DLL only shows up as an exception at that call.
	''' </summary>
	Declare Function SqsInitDBProc Lib "DrmExt.dll" () As Boolean
	''' <summary>
	''' ssDisConnect calls this after a disconnect, and ssConnect calls it when a connect fails or
	''' throws. Neither caller checks its Boolean result.
	''' </summary>
	Declare Function SqsEndDBProc Lib "DrmExt.dll" () As Boolean
	''' <summary>
	''' All five strings are ByRef. ssConnect hands over its own ByVal parameters, so anything the
	''' DLL writes back stays inside ssConnect. ssConnect treats a return of 0 as a failed connect.
	''' </summary>
	Declare Function SqsConnectDB Lib "DrmExt.dll" (ByRef ServerName As String, ByRef DBName As String, ByRef UserName As String, ByRef UserPassword As String, ByRef UserCompany As String) As Integer
	Declare Function SqsDisconnectDB Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Boolean
	Declare Function SqsDisableMessages Lib "DrmExt.dll" (ByVal DisableMessages As Boolean)
	''' <summary>
	''' SqsCopyDocument and SqsMoveDocument both take the destination type and number before the
	''' source type and number, then the reverse flag.
	''' </summary>
	Declare Function SqsCopyDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByRef DestDoctype As String, ByVal DestDocnum As Integer, ByRef SourceDoctype As String, ByVal SourceDocnum As Integer, ByVal ReverseValues As Boolean) As Boolean
	Declare Function SqsMoveDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByRef DestDoctype As String, ByVal DestDocnum As Integer, ByRef SourceDoctype As String, ByVal SourceDocnum As Integer, ByVal ReverseValues As Boolean) As Boolean
	Declare Function SqsSetDisputed Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal Dispute As Boolean) As Boolean
	''' <summary>
	''' ssOpenDocument calls this only after SqsStartDocumentType succeeds on the same input handle.
	''' </summary>
	Declare Function SqsGetDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByRef DocumentType As String, ByVal DocNum As Integer, ByVal ReverseValues As Boolean) As Boolean
	Declare Function SqsDeleteDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByRef DocumentType As String, ByVal DocNum As Integer) As Boolean
	Declare Function SqsDeleteRowOnDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short) As Boolean
	Declare Function SqsInsertRowOnDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal iRowNum As Short) As Boolean
    ''' <summary>
    ''' ssStartInput stores this result in mintInputID. Every document-level Declare that follows
    ''' takes that handle as its first argument.
    ''' </summary>
    Declare Function SqsOpenInput Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    ''' <summary>
    ''' OptionString is ByRef. When ssSetOptions passes a literal such as "", VB passes a temporary
    ''' copy, so the literal itself cannot be changed by the call.
    ''' </summary>
    Declare Function SqsSetOption Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal mOption As Short, ByVal OptionValue As Short, ByRef OptionString As String) As Boolean
    Declare Function SqsGetOption Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal mOption As Short) As Short
    Declare Function SqsSetItemDefault Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByRef ItemValue As String) As Boolean
    Declare Function SqsSetRowItemDefault Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short, ByRef ItemValue As String) As Boolean
    Declare Function SqsStartDocumentType Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByRef DocumentType As String) As Boolean
	Declare Function SqsStartDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal DocNum As Integer) As Boolean
	''' <summary>
	''' ssStartDocument calls this only when it is given document number 0. It passes the returned
	''' number straight to SqsStartDocument without checking it.
	''' </summary>
	Declare Function SqsGetDocumentNumber Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Integer
	''' <summary>
	''' ssPost reads this only after SqsPost returns True, and appends it to the stored document
	''' type.
	''' </summary>
	Declare Function SqsGetPostedDocumentNumber Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Integer
	Declare Function SqsLastDocumentNumber Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Integer
	''' <summary>
	''' ssStartDocument sets the document-level items (date, year code, period) through this call.
	''' Row-level items go through SqsSetRowItem.
	''' </summary>
	Declare Function SqsSetItem Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByRef ItemValue As String) As Boolean
	''' <summary>
	''' The VBString functions return the item as a managed String. Each has a matching Length
	''' function that returns a Short.
	''' </summary>
	Declare Function SqsGetItemVBString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As String
	Declare Function SqsSetReverseItem Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByRef ItemValue As String) As Boolean
	Declare Function SqsGetReverseItemVBString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As String
	Declare Function SqsGetDefaultItemVBString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As String
	Declare Function SqsGetItemLength Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As Short
	''' <summary>
	''' Row is Short. ssAddLine passes an Integer row and ssUpdateDocument passes the literal 1, and
	''' Option Strict Off narrows both implicitly at the call.
	''' </summary>
	Declare Function SqsSetRowItem Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short, ByRef ItemValue As String) As Boolean
	Declare Function SqsGetRowItemVBString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short) As String
	Declare Function SqsGetRowItemLength Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short) As Short
    ''' <summary>
    ''' The result is used only to choose between two identical branches in ssValidate, so the error
    ''' number decides what ssValidate returns.
    ''' </summary>
    Declare Function SqsValidate Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal nOption As Short) As Boolean
    Declare Function SqsValidateRow Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal nOption As Short) As Boolean
    ''' <summary>
    ''' ssPost builds its result from the stored type and SqsGetPostedDocumentNumber only when this
    ''' returns True.
    ''' </summary>
    Declare Function SqsPost Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Boolean
    ''' <summary>
    ''' ssStopInput calls this and then clears mintInputID.
    ''' </summary>
    Declare Function SqsCloseInput Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Boolean
	Declare Sub SqsShowError Lib "DrmExt.dll" ()
	''' <summary>
	''' SqsGetVBErrorText and SqsGetErrorNumber take no handle. The error they report is not
	''' selected by any of the four handles this class keeps.
	''' </summary>
	Declare Function SqsGetVBErrorText Lib "DrmExt.dll" () As String
	Declare Function SqsGetErrorLength Lib "DrmExt.dll" () As Short
	Declare Function SqsGetErrorNumber Lib "DrmExt.dll" () As Short
	Declare Function SqsDocumentFromOrder Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByRef sOrderType As String, ByVal lOrderNumber As Integer) As Boolean
	Declare Function SqsSetReport Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal hRptWnd As Integer, ByRef sFileName As String) As Boolean
	Declare Function SqsSetRowDifferentSignsOption Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal bAllowed As Boolean) As Boolean
	Declare Function SqsGetWarningCount Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Short
	Declare Function SqsGetVBWarning Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Warning As Short) As String
	Declare Function SqsGetWarningLength Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Warning As Short) As Short
	Declare Sub SqsResetWarnings Lib "DrmExt.dll" (ByVal SqsInput As Integer)
	''' <summary>
	''' ssOpenAccount stores the result in mintAccountID, which every account wrapper in this class
	''' passes as the first argument.
	''' </summary>
	Declare Function SqsOpenAccount Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
	Declare Function SqsCloseAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
	''' <summary>
	''' ssGetAccount passes its ByVal ledger and account strings. Anything written back through
	''' these ByRef parameters stays inside that method.
	''' </summary>
	Declare Function SqsGetAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef Ledger As String, ByRef Account As String) As Boolean
	Declare Function SqsFindAccountByIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef Ledger As String, ByRef IndexValue As String, ByVal ShowList As Boolean) As Short
	Declare Function SqsGetNextAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Short
	''' <summary>
	''' ssNewAccount calls this with the same argument pattern as SqsGetAccount.
	''' </summary>
	Declare Function SqsNewAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef Ledger As String, ByRef Account As String) As Boolean
	Declare Function SqsGetAccountItemLength Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal ItemID As Short) As Short
	Declare Function SqsGetAccountItemVBString Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal ItemID As Short) As String
	''' <summary>
	''' Every item sent by ssSetAccountBasicItems and ssSetAccountAddressItems goes through this one
	''' Declare, each time with a different item ID.
	''' </summary>
	Declare Function SqsSetAccountItem Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal ItemID As Short, ByRef Value As String) As Boolean
	''' <summary>
	''' ssUpdateAccount passes mintAccountID to this call unchanged and returns its result.
	''' </summary>
	Declare Function SqsUpdateAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
	Declare Function SqsSetAccountOption Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal nOption As Short, ByVal OptionValue As Short, ByRef OptionString As String) As Boolean
	Declare Function SqsFindAccountTerms Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Short
	Declare Function SqsGetNextAccountTerms Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
	Declare Function SqsGetAccountTermsByIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal Index As Integer) As Short
	Declare Function SqsUpdateAccountTerms Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
	Declare Function SqsNewAccountTerms Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
	Declare Function SqsFindAccountIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef IndexName As String) As Short
	Declare Function SqsGetNextAccountIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
	Declare Function SqsUpdateAccountIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
	Declare Function SqsNewAccountIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef IndexName As String, ByRef IndexValue As String) As Boolean
	Declare Function SqsFindAccountsByLedger Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef lpLedger As String, ByRef lpFromAccount As String, ByRef lpToAccount As String) As Short
	Declare Function SqsAutoGenerateAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef lpNewTitle As String, ByRef lpNewCapitalPeriod As String) As Boolean
    ''' <summary>
    ''' These three index-item calls take the database handle, not an account handle, along with
    ''' ledger, account, index and item strings.
    ''' </summary>
    Declare Function SqsAddAccountIndexItem Lib "DrmExt.dll" (ByVal SqsDB As Integer, ByRef lpLedger As String, ByRef lpAccount As String, ByRef lpIndex As String, ByRef lpIndexItem As String) As Boolean
    Declare Function SqsModifyAccountIndexItem Lib "DrmExt.dll" (ByVal SqsDB As Integer, ByRef lpLedger As String, ByRef lpAccount As String, ByRef lpIndex As String, ByRef lpIndexItem As String) As Boolean
    Declare Function SqsDeleteAccountIndexItem Lib "DrmExt.dll" (ByVal SqsDB As Integer, ByRef lpLedger As String, ByRef lpAccount As String, ByRef lpIndex As String, ByRef lpIndexItem As String) As Boolean
	Declare Function SqsSetAccountEntityItem Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal wItemID As Short, ByRef lpValue As String) As Boolean
	Declare Function SqsGetAccountEntityItemLength Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal wItemID As Short) As Short
	Declare Function SqsGetAccountEntityItemVBString Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal wItemID As Short) As String
	Declare Function SqsSetAccountEntityItemByName Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef lpItem As String, ByRef lpValue As String) As Boolean
	Declare Function SqsGetAccountEntityItemLengthByName Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef lpItem As String) As Short
	Declare Function SqsGetAccountEntityItemVBStringByName Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef lpItem As String) As String
	Declare Function SqsFindAccountEntities Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Short
	Declare Function SqsGetNextAccountEntity Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
	Declare Function SqsGetAccountEntityByIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal nIndex As Short) As Boolean
	Declare Function SqsUpdateAccountEntity Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
	Declare Function SqsNewAccountEntity Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef lpEntity As String) As Boolean
	''' <summary>
	''' ssStartAlloc stores this result in mintAllocID. ssAllocSelectDetails, ssAllocateRow,
	''' ssAllocPost and ssCloseAlloc all pass that handle.
	''' </summary>
	Declare Function SqsAllocOpen Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
	Declare Function SqsAllocAddDetail Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByRef DocType As String, ByVal DocNum As Integer, ByVal Refno As Integer) As Boolean
	Declare Function SqsAllocPost Lib "DrmExt.dll" (ByVal SqsAlloc As Integer) As Boolean
	Declare Function SqsAllocReset Lib "DrmExt.dll" (ByVal SqsAlloc As Integer) As Boolean
    Declare Function SqsAllocClose Lib "DrmExt.dll" (ByVal SqsAlloc As Integer) As Boolean
    ''' <summary>
    ''' ssAllocSelectDetails passes its three Object arguments and an empty order-by, and returns
    ''' this Short unchanged.
    ''' </summary>
    Declare Function SqsAllocSelectDetails Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByRef Nominal As String, ByRef Account As String, ByRef WhereClause As String, ByRef OrderBy As String) As Short
    Declare Function SqsAllocGetRowItemVBString Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Row As Short, ByVal ItemID As Short) As String
	Declare Function SqsAllocGetRowItemLength Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Row As Short, ByVal ItemID As Short) As Short
	''' <summary>
	''' ssAllocateRow always passes True for Allocate.
	''' </summary>
	Declare Function SqsAllocateRow Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Row As Short, ByVal Allocate As Boolean) As Boolean
	''' <summary>
	''' SqsUndoAllocation takes the database handle, not an allocation handle, with an allocation
	''' type string and number.
	''' </summary>
	Declare Function SqsUndoAllocation Lib "DrmExt.dll" (ByVal SqsDB As Integer, ByRef sAllocType As String, ByVal lAllocNum As Integer) As Boolean
	Declare Function SqsGetLastAllocNum Lib "DrmExt.dll" (ByVal SqsAlloc As Integer) As Integer
	Declare Function SqsForceAllocNum Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal lAllocNum As Integer) As Boolean
	Declare Function SqsCurrencyRatesOpen Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
	Declare Function SqsCurrencyRatesClose Lib "DrmExt.dll" (ByVal SqsCurrencyRates As Integer) As Boolean
	Declare Function SqsConvertAVBValue Lib "DrmExt.dll" (ByVal SqsCurrencyRates As Integer, ByRef FromValue As String, ByRef FromCurrency As String, ByRef ToCurrency As String, ByRef ConvDate As String, ByVal RoundedValue As Boolean) As String
	Declare Function SqsCloseOrder Lib "DrmExt.dll" (ByVal SqsPOrder As Integer) As Boolean
	Declare Function SqsGetOrder Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByRef sDocType As String, ByVal lDocNumber As Integer) As Boolean
	Declare Function SqsGetVBOrderAddressItem Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iAddressID As Short, ByVal iItemID As Short) As String
	Declare Function SqsGetVBOrderItem Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iItemID As Short) As String
	Declare Function SqsGetVBOrderProductItem Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iRowID As Short, ByVal iItemID As Short) As String
	Declare Function SqsGetVBOrderRowItem Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iRowID As Short, ByVal iItemID As Short) As String
	Declare Function SqsGetVBOrderSupplierItem Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iItemID As Short) As String
	''' <summary>
	''' SqsOpenOrder returns an order handle from the database handle. The order calls around it
	''' take that handle, except SqsDeleteOrder, SqsExportOrder and the status setters, which take
	''' the database handle.
	''' </summary>
	Declare Function SqsOpenOrder Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
	Declare Function SqsPostOrder Lib "DrmExt.dll" (ByVal SqsPOrder As Integer) As Boolean
	Declare Function SqsStartOrderType Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByRef DocumentType As String) As Boolean
	Declare Function SqsStartOrder Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal lDocNum As Integer) As Boolean
	Declare Function SqsDeleteOrder Lib "DrmExt.dll" (ByVal SqsDB As Integer, ByRef sOrderType As String, ByVal lOrderNum As Integer) As Boolean
	Declare Function SqsDeleteOrderRow Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iRowNum As Short) As Boolean
	Declare Function SqsGetOrderOption Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iOption As Short) As Short
	Declare Function SqsInsertOrderRow Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iRowNum As Short) As Boolean
	Declare Function SqsSetOrderItem Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iItemID As Short, ByRef sItemValue As String) As Boolean
	Declare Function SqsSetOrderOption Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iOption As Short, ByVal iOptionValue As Short, ByRef sOptionString As String) As Boolean
	Declare Function SqsSetOrderRowItem Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iRow As Short, ByVal iItemID As Short, ByRef sItemValue As String) As Boolean
	Declare Function SqsSetOrderStatus Lib "DrmExt.dll" (ByVal SqsDB As Integer, ByRef sOrderType As String, ByVal lOrderNum As Integer, ByRef sStatus As String) As Boolean
    Declare Function SqsSetOrderRowStatus Lib "DrmExt.dll" (ByVal SqsDB As Integer, ByRef sOrderType As String, ByVal lOrderNum As Integer, ByVal iRow As Short, ByRef sStatus As String) As Boolean
    Declare Function SqsSetOrderStatusEx Lib "DrmExt.dll" (ByVal SqsDB As Integer, ByRef sOrderType As String, ByVal lOrderNum As Integer, ByRef sStatus As String, ByVal bShowErrors As Boolean) As Boolean
    Declare Function SqsSetOrderRowStatusEx Lib "DrmExt.dll" (ByVal SqsDB As Integer, ByRef sOrderType As String, ByVal lOrderNum As Integer, ByVal iRow As Short, ByRef sStatus As String, ByVal bShowErrors As Boolean) As Boolean
    Declare Function SqsValidateOrder Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iOption As Short) As Boolean
    Declare Function SqsValidateOrderRow Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iRow As Short, ByVal iOption As Short) As Boolean
    Declare Function SqsOpenAuthorisation Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    Declare Function SqsOpenDocumentAuthorisation Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
	Declare Function SqsAddAuthorisation Lib "DrmExt.dll" (ByVal SqsAuth As Integer, ByRef sDocType As String, ByVal lDocNum As Integer, ByVal lRowNum As Integer, ByRef sUserGroup As String, ByVal iLevel As Short) As Boolean
	Declare Function SqsAddAuthorisationUser Lib "DrmExt.dll" (ByVal SqsAuth As Integer, ByRef sDocType As String, ByVal lDocNum As Integer, ByVal lRowNum As Integer, ByRef sUser As String, ByVal iLevel As Short) As Boolean
	Declare Function SqsCloseAuthorisation Lib "DrmExt.dll" (ByVal SqsAuth As Integer) As Boolean
    Declare Function SqsExportOrder Lib "DrmExt.dll" (ByVal SqsDB As Integer, ByRef OrdType As String, ByRef OrdNum As String, ByRef FileName As String) As Boolean
    Declare Function SqsImportInvoice Lib "DrmExt.dll" (ByVal SqsDB As Integer, ByRef DocType As String, ByRef VATNom As String, ByRef FileName As String) As Boolean
    ''' <summary>
    ''' SqsImportVBXMLFile returns a String, not a Boolean like the import and export calls just
    ''' above it.
    ''' </summary>
    Declare Function SqsImportVBXMLFile Lib "DrmExt.dll" (ByVal SqsDB As Integer, ByRef sFileName As String) As String

#End Region

	''' <summary>
	''' Returns the engine's database handle, or 0 if an exception occurs. Pair each successful
	''' connect with ssDisConnect.
	''' </summary>
	Public Function ssConnect(ByVal strServerName As String, ByVal strDBName As String,
							  ByVal strUserName As String, ByVal strUserPassword As String,
							  ByVal strUserCompany As String) As Integer

		''Initialise objects
		mintDBID = 0

        ' SqsInitDBProc must run before SqsConnectDB. ssDisConnect undoes it with SqsEndDBProc
        ' after the disconnect; a failed connect undoes it here.
        Dim blnInit As Boolean = False
        ' SqsInitDBProc's Boolean result is ignored. blnInit turns True as soon as the call
        ' returns without throwing, because from then on an SqsEndDBProc is owed.
        Try
            ''Init API object
            SqsInitDBProc()
            blnInit = True

            ''Connect to database
            mintDBID = SqsConnectDB(strServerName, strDBName, strUserName, strUserPassword, strUserCompany)

            ' A database handle of 0 means the connect failed. blnInit is cleared before
            ' SqsEndDBProc runs, so if that end call throws, the Catch below does not call
            ' SqsEndDBProc a second time.
            If mintDBID = 0 Then
                blnInit = False
                SqsEndDBProc()
            End If

        Catch ex As Exception
            ' The init is undone only if SqsInitDBProc itself returned. If SqsInitDBProc threw,
            ' blnInit is still False and nothing is ended. A throw from the end call is swallowed
            ' so ssConnect still returns.
            If blnInit Then
                Try
                    SqsEndDBProc()
                Catch exEnd As Exception

                End Try
            End If
        End Try

        ''Return the DB ID
		ssConnect = mintDBID
	End Function

	''' <summary>
	''' Returns True only when SqsDisconnectDB reports success. After that, mintDBID is 0, so the
	''' account, input and allocation openers pass 0 until ssConnect runs again.
	''' </summary>
	Public Function ssDisConnect() As Boolean

        Dim blnReturn As Boolean = False

        ' If SqsDisconnectDB throws, SqsEndDBProc is skipped as well, blnReturn stays False and
        ' mintDBID keeps its value.
        Try
            ' A failed connect has already ended the init in ssConnect.
            If mintDBID = 0 Then Return False
            ' The result reflects only the disconnect. SqsEndDBProc's result is not checked.
            blnReturn = SqsDisconnectDB(mintDBID)
            ' SqsEndDBProc runs even when SqsDisconnectDB returned False, so a failed disconnect
            ' still ends the init.
            SqsEndDBProc()

            ' The handle is cleared only when neither call throws.
            mintDBID = 0
        Catch ex As Exception

        End Try

		' With no database handle, this returns False without calling the engine.
		Return blnReturn
	End Function

	''' <summary>
	''' Needs a database handle from ssConnect. Returns 0 if an exception occurs.
	''' </summary>
	Public Function ssStartInput() As Integer

		' The handle is cleared first, so an exception from SqsOpenInput returns 0. Any previous
		' input handle is overwritten without being closed, so call ssStopInput before starting a
		' second input.
		mintInputID = 0

        Try
            ''Start Processing
            mintInputID = SqsOpenInput(mintDBID)

        Catch ex As Exception

        End Try

        ''Return the Input ID
        Return mintInputID
	End Function

	''' <summary>
	''' Returns the engine's close result, or False if the call throws.
	''' </summary>
	Public Function ssStopInput() As Boolean

        Dim blnReturn As Boolean = False

        ' After a successful return, every document method passes handle 0 until ssStartInput runs
        ' again.
        Try
            ' The stored handle is cleared whatever the close returned, unless the close throws.
            blnReturn = SqsCloseInput(mintInputID)
            ' The handle is cleared even when SqsCloseInput returned False, so that input can no
            ' longer be closed through this class.
            mintInputID = 0
        Catch ex As Exception

        End Try

        Return blnReturn
	End Function

	''' <summary>
	''' Stops at the first option the engine rejects and returns False. Options already applied stay
	''' applied. An empty currency sends no currency; any other string sets it as the document
	''' currency.
	''' </summary>
	Public Function ssSetOptions(ByVal blnSuppressXrefs As Boolean,
								 ByVal strCurrency As String) As Boolean

		' The options are set one call at a time on the current input handle, so ssStartInput must
		' have run. The order matters only in that the first rejection stops the rest.
		Try
            ''Setup the options
            If strCurrency = "" Then
                ' With an empty currency, the option value is SQSOP_NOCURRENCY (3) and the option
                ' string is empty.
                If SqsSetOption(mintInputID, SQSOP_DOCUMENTCURRENCY, SQSOP_NOCURRENCY, "") = False Then
                    Return False
                End If
            Else
                ' Otherwise the code, for example "EUR", goes in as the option string with
                ' SQSOP_SETCURRENCY (2).
                If SqsSetOption(mintInputID, SQSOP_DOCUMENTCURRENCY, SQSOP_SETCURRENCY, strCurrency) = False Then
                    Return False
                End If
            End If
            ' Currencies are set to SQSOP_CURRENCIESENTERED (2) whatever currency was chosen
            ' above.
            If SqsSetOption(mintInputID, SQSOP_CURRENCIES, SQSOP_CURRENCIESENTERED, "") = False Then
                Return False
            End If
            ' Discounts are always suppressed (value 1).
            If SqsSetOption(mintInputID, SQSOP_DISCOUNTS, SQSOP_SUPPRESSDISCOUNTS, "") = False Then
                Return False
            End If
            ' Date format is always SQSOP_DATE_INI (0).
            If SqsSetOption(mintInputID, SQSOP_DATE_FORMAT, SQSOP_DATE_INI, "") = False Then
                Return False
            End If
            ' The date checks are bit flags combined with Or: 1 Or 2 Or 8 gives 11.
            If SqsSetOption(mintInputID, SQSOP_DATES, SQSOP_AFTER_PERIOD_END Or SQSOP_AFTER_TODAY Or SQSOP_BEFORE_PERIOD_START, "") = False Then
                Return False
            End If
            ' This is a second call on the same SQSOP_DATES option, carrying only the value 4.
            If SqsSetOption(mintInputID, SQSOP_DATES, SQSOP_BEFORE_OLD_DAYS, "") = False Then
                Return False
            End If
            ' Closed periods are always allowed (value 0).
            If SqsSetOption(mintInputID, SQSOP_CLOSED_PERIODS, SQSOP_ALLOW_CLOSED_PERIODS, "") = False Then
                Return False
            End If
            ' Cross-reference display follows the caller's flag. Warnings and lists are always
            ' suppressed.
            If blnSuppressXrefs = True Then
                ' A True flag sends SQSOP_SUPPRESSXREF (1).
                If SqsSetOption(mintInputID, SQSOP_XREF, SQSOP_SUPPRESSXREF, "") = False Then
                    Return False
                End If
            Else
                ' A False flag sends SQSOP_SHOWXREF (0).
                If SqsSetOption(mintInputID, SQSOP_XREF, SQSOP_SHOWXREF, "") = False Then
                    Return False
                End If
            End If
            ' Warnings are suppressed with value 1.
            If SqsSetOption(mintInputID, SQSOP_WARNINGS, SQSOP_SUPPRESSWARNINGS, "") = False Then
                Return False
            End If
            ' Lists are suppressed with value 1. This is the last option; once it succeeds, the
            ' function result becomes True.
            If SqsSetOption(mintInputID, SQSOP_LISTS, SQSOP_SUPPRESSLISTS, "") = False Then
                Return False
            End If

            ' True only when every option was accepted. An exception leaves the function's default
            ' value, False.
            ssSetOptions = True

        Catch ex As Exception

        End Try

	End Function

	''' <summary>
	''' Both strings must be non-empty, or False is returned before any engine call.
	''' blnReverseValues is passed straight to SqsGetDocument.
	''' </summary>
	Public Function ssOpenDocument(ByVal strDocumentType As String, ByVal strTranType As String,
								   ByVal intDocumentNumber As Integer, ByVal blnReverseValues As Boolean) As Boolean

		' blnReturn becomes True only after both engine calls succeed. An exception leaves it
		' False.
		Dim blnReturn As Boolean = False

		' An empty type returns before mstrDocType is touched, so ssPost keeps the previous type.
		If strDocumentType = "" Then
			Return False
		End If

		' An empty transaction type also returns before mstrDocType changes.
		If strTranType = "" Then
			Return False
		End If

		' Stored before the engine calls, so a failed open still changes the type ssPost will use.
		mstrDocType = strDocumentType

		' Both calls use mintInputID, so ssStartInput must have run first.
		Try
			' The document type is selected before the document is fetched.
			If SqsStartDocumentType(mintInputID, strDocumentType) = False Then
				Return False
			End If
			' The document number and reverse flag pass through unchanged. The same type string is
			' sent again here.
			If SqsGetDocument(mintInputID, strDocumentType, intDocumentNumber, blnReverseValues) = False Then
				Return False
			End If

			' Reached only when both calls returned True.
			blnReturn = True

		Catch ex As Exception

		End Try

		' Returns False on an empty argument, on either engine rejection, or on any exception.
		Return blnReturn

	End Function

	''' <summary>
	''' Acts on the document already loaded in the input. The unset Date value (#12:00:00 AM#) means
	''' no due date was given: nothing changes and True is returned.
	''' </summary>
	Public Function ssUpdateDocument(Optional ByVal dtDueDate As Date = #12:00:00 AM#) As Boolean

		' Starts False, so an exception from SqsSetRowItem or Format is reported as False.
		Dim blnReturn As Boolean = False

		Try
			''Set due date
			If dtDueDate <> #12:00:00 AM# Then
				' Only row 1 gets the due date. The format gives day.month.four-digit year with
				' leading zeros and literal dots.
				If SqsSetRowItem(mintInputID, 1, QC_DUEDATE, Format(dtDueDate, "dd.MM.yyyy")) = False Then
					' A rejected due date returns False with the document otherwise unchanged by
					' this method.
					Return False
				End If
			End If

			' True also covers the case where no due date was passed and no engine call was made.
			blnReturn = True

		Catch ex As Exception

		End Try

		' Other header or row changes must go through the other methods; this one touches only the
		' row 1 due date.
		Return blnReturn

	End Function

	''' <summary>
	''' Type, transaction type and date are required; any of them missing returns False with no
	''' engine call. An empty year code or period leaves that item unset here.
	''' </summary>
	Public Function ssStartDocument(ByVal strDocumentType As String, ByVal strTranType As String,
									ByVal dtDocumentDate As Date, ByVal intDocumentNumber As Integer,
									ByVal strYearCode As String, ByVal strPeriod As String) As Boolean

		' Same pattern as the other document methods: False unless every required step succeeds.
		Dim blnReturn As Boolean = False

		If strDocumentType = "" Then
			Return False
		End If

		If strTranType = "" Then
			Return False
		End If

		' #12:00:00 AM# equals the default Date, midnight on the first day of year 1. An unset
		' date therefore fails here instead of being sent.
		If dtDocumentDate = #12:00:00 AM# Then
			Return False
		End If

		' Stored before the engine calls. A later failure still leaves this type in place for
		' ssPost.
		mstrDocType = strDocumentType

		Try
			''Try to select the doctype
			If SqsStartDocumentType(mintInputID, strDocumentType) = False Then
				Return False
			End If

			''Get the document number from API
			If intDocumentNumber = 0 Then
				' A number of 0 asks the engine for one, and the fetched value replaces the local
				' copy. intDocumentNumber is ByVal, so the caller never sees it; ssPost reports
				' the posted number instead.
				intDocumentNumber = SqsGetDocumentNumber(mintInputID)
			End If
			' The number (given or fetched) must be started before the header items below are set.
			If SqsStartDocument(mintInputID, intDocumentNumber) = False Then
				' Any non-zero number the caller passed is started as given, without asking the
				' engine first.
				Return False
			End If
			' The document date is written as dd.MM.yyyy.
			If SqsSetItem(mintInputID, QC_DOCDATE, Format(dtDocumentDate, "dd.MM.yyyy")) = False Then
				' A rejected date stops the method before the year code and period are tried.
				Return False
			End If
			If strYearCode <> "" Then
				' The year code is sent as given, with no format check here.
				If SqsSetItem(mintInputID, QC_YEARCODE, strYearCode) = False Then
					Return False
				End If
			End If
			If strPeriod <> "" Then
				' The period is sent as given, with no format check here.
				If SqsSetItem(mintInputID, QC_PERIOD, strPeriod) = False Then
					Return False
				End If
			End If

			' True means the type, number, date and any given year code and period were all
			' accepted.
			blnReturn = True

		Catch ex As Exception

		End Try

		' On False, some of the steps may already have been applied to the input.
		Return blnReturn

	End Function

	''' <summary>
	''' Sets the items of one row on the open document. The row number is narrowed to Short, so
	''' values above 32767 overflow and the call returns False. A failure part-way leaves the items
	''' already set on that row in place.
	''' </summary>
	Public Function ssAddLine(ByVal intRowNumber As Integer, ByVal strDescription As String,
							  ByVal dblValue As Double, ByVal intDPs As Integer, ByVal dblDefaultFXrate As Double,
							  ByVal strNominalCode As String, ByVal strAccount1Code As String, ByVal strAccount2Code As String,
							  ByVal dblUserValue As Double, ByVal strUF1 As String, ByVal strUF2 As String, ByVal strUF3 As String,
							  ByVal dtDueDate As Date, ByVal strTranType As String) As Boolean

		' Returns False on the first rejected item or on any exception, including overflow of the
		' row number or an out-of-range intDPs.
		Dim blnReturn As Boolean = False

		Try

			' Nominal and description are always sent, even when empty.
			If SqsSetRowItem(mintInputID, intRowNumber, QC_NOMINAL, strNominalCode) = False Then Return False
			' The description goes second, right after the nominal.
			If SqsSetRowItem(mintInputID, intRowNumber, QC_DESCRIPTION, strDescription) = False Then Return False
			''Need to force value to the required number of DP
			If SqsSetRowItem(mintInputID, intRowNumber, QC_VALUE,
							 Convert.ToString(Round(dblValue, intDPs))) = False Then
				' Math.Round rounds half to even and throws if intDPs is outside 0 to 15, which
				' the Catch turns into False. For example, 0.125 rounds to 0.12, not 0.13.
				' Convert.ToString uses the current culture and drops trailing zeros, so 12.5 with
				' 2 DPs is sent as "12.5", and in a culture with a comma decimal separator as
				' "12,5".
				Return False
			End If

			''Allow Account 1
			If strAccount1Code <> "" Then
				' The account is sent only when a code is given.
				If SqsSetRowItem(mintInputID, intRowNumber, QC_ACCOUNT, strAccount1Code) = False Then
					' An empty strAccount1Code sends nothing, so whatever the row already holds
					' for this item is left alone.
					Return False
				End If
			End If

			''Allow Account 2
			If strAccount2Code <> "" Then
				' 2352 is both QC_2NDACCOUNT and QC_L3ACCOUNT.
				If SqsSetRowItem(mintInputID, intRowNumber, QC_2NDACCOUNT, strAccount2Code) = False Then
					' Same rule as the first account: empty means not sent.
					Return False
				End If
			End If

			''Allow Uservalue
			If dblUserValue <> 0 Then
				' The user value is always rounded to 2 decimal places, whatever intDPs says, and
				' a zero user value is never sent.
				If SqsSetRowItem(mintInputID, intRowNumber, QC_USERVALUE,
								 Convert.ToString(Round(dblUserValue, 2))) = False Then
					' Rounding here is also half to even: 2.675 is held in binary just below 2.675
					' and comes out as 2.67.
					Return False
				End If
			End If

			' Each user field is sent only when non-empty, in the order 1, 2, 3.
			If strUF1 <> "" Then
				If SqsSetRowItem(mintInputID, intRowNumber, QC_USERFIELD1, strUF1) = False Then Return False
			End If

			' The second user field follows the same empty-means-skip rule.
			If strUF2 <> "" Then
				If SqsSetRowItem(mintInputID, intRowNumber, QC_USERFIELD2, strUF2) = False Then Return False
			End If

			' The third user field follows the same empty-means-skip rule.
			If strUF3 <> "" Then
				If SqsSetRowItem(mintInputID, intRowNumber, QC_USERFIELD3, strUF3) = False Then Return False
			End If

			''Allow due date
			If dtDueDate <> #12:00:00 AM# Then
				' The unset Date value means no row due date.
				If SqsSetRowItem(mintInputID, intRowNumber, QC_DUEDATE,
								 Format(dtDueDate, "dd.MM.yyyy")) = False Then
					' A rejected row due date stops the method before the transaction type and
					' currency values are sent.
					Return False
				End If
			End If

			If strTranType <> "" Then
				' The transaction type goes in with QC_TRANTYPE (2702), and only when non-empty.
				If SqsSetRowItem(mintInputID, intRowNumber, QC_TRANTYPE, strTranType) = False Then Return False
			End If

			' Only a rate above zero sets the currency values. A zero or negative rate leaves both
			' currency items to the engine.
			If dblDefaultFXrate > 0 Then

				' Converts the raw value, not the already rounded one, and rounds the product to
				' intDPs. For example, 100 × 1.23456 = 123.456, which becomes "123.46" with 2 DPs.
				' The nominal-currency item and the account-currency item both get this same converted
				' amount.
				If SqsSetRowItem(mintInputID, intRowNumber, QC_NOMCURRENCY, Convert.ToString(Round((dblValue * dblDefaultFXrate), intDPs))) = False Then Return False
				' This is the last item set. Its failure returns False with the nominal-currency
				' item already set on the row.
				If SqsSetRowItem(mintInputID, intRowNumber, QC_ACCCURRENCY, Convert.ToString(Round((dblValue * dblDefaultFXrate), intDPs))) = False Then Return False

			End If

			' Reached only after every item that was sent has been accepted.
			blnReturn = True

		Catch ex As Exception

		End Try

		' There is no rollback: on False, earlier items on the row stay as set.
		Return blnReturn

	End Function

	''' <summary>
	''' Returns error text rather than a flag. Callers must treat any non-empty result as a failure.
	''' </summary>
	Public Function ssValidate() As String

		' Stays empty unless the engine reports an error number. It is returned as is when neither
		' branch returns.
		Dim strReturn As String = ""

		Try
			' The engine's error text is returned whenever an error number is set, whichever way
			' SqsValidate returned.
			If SqsValidate(mintInputID, VALIDATE_ALL) Then
				''Get the error
				If SqsGetErrorNumber() <> 0 Then
					' The text comes from SqsGetVBErrorText, which takes no handle.
					Return SqsGetVBErrorText()
				End If
			Else
				''Get the error
				If SqsGetErrorNumber() <> 0 Then
					' Same call as the True branch, reached when SqsValidate returns False.
					Return SqsGetVBErrorText()
				End If
			End If

		Catch ex As Exception

		End Try

		' An empty string means no error number was set, or an exception was caught.
		Return strReturn

	End Function

	''' <summary>
	''' The result is a string, not a flag: empty means the post failed or threw, and anything else
	''' is the posted reference.
	''' </summary>
	Public Function ssPost() As String

		' An empty string is the failure result, including when SqsPost returns False or any call
		' throws.
		Dim strReturn As String = ""

		Try
			''First attempt at posting
			If SqsPost(mintInputID) Then
				' On success the result is the document type, a dot and the posted number. For
				' example, type "INV" posted as 42 gives "INV.42". An empty string means the post
				' did not succeed.
				Return mstrDocType & "." & Convert.ToString(SqsGetPostedDocumentNumber(mintInputID))
			End If

		Catch ex As Exception

		End Try

		' Error text is not collected here. A caller that needs it after an empty result can call
		' ssGetVBErrorText.
		Return strReturn

	End Function

	''' <summary>
	''' Uses the input handle, so ssStartInput must have run.
	''' </summary>
	Public Function ssDeleteDocument(ByVal strDoctype As String, ByVal intDocNum As Integer) As Boolean

		' Mirrors SqsDeleteDocument's result. An exception also gives False.
		Dim blnReturn As Boolean = False

		Try
			''Delete the document
			If SqsDeleteDocument(mintInputID, strDoctype, intDocNum) Then
				blnReturn = True
			End If

		Catch ex As Exception

		End Try

        ' True only when the engine reported the delete as done.
        Return blnReturn

	End Function

    Public Function ssReverseDocument(ByVal strDoctype As String, ByVal intDocNum As Integer, ByVal strNewDocType As String) As String

        Dim strReturn As String = "Function missing in 3.2"

        Try
        Catch ex As Exception

        End Try

        Return strReturn

    End Function

	''' <summary>
	''' Needs a database handle. Returns 0 if an exception occurs.
	''' </summary>
	Public Function ssOpenAccount() As Integer

		' Cleared first, so an exception returns 0. Any earlier account handle is overwritten
		' without being closed, so call ssCloseAccount first.
		mintAccountID = 0

		Try

			' Without a prior ssConnect, this passes mintDBID as 0.
			mintAccountID = SqsOpenAccount(mintDBID)

		Catch ex As Exception

		End Try

		Return mintAccountID

	End Function

    ''' <summary>
    ''' Needs an account handle from ssOpenAccount. The ledger and account go ByRef to the DLL from
    ''' this method's own copies.
    ''' </summary>
    Public Function ssGetAccount(ByVal strLedger As String, ByVal strAccount As String) As Boolean

        Dim blnReturn As Boolean = False

        Try

            ' Loads an existing account into the account handle. False on failure or exception.
            blnReturn = SqsGetAccount(mintAccountID, strLedger, strAccount)

        Catch ex As Exception

        End Try

        Return blnReturn

    End Function

	''' <summary>
	''' Needs an account handle from ssOpenAccount. The result is returned as the engine reports it.
	''' </summary>
	Public Function ssNewAccount(ByVal strLedger As String, ByVal strAccount As String) As Boolean

		Dim blnReturn As Boolean = False

		Try

			' Starts a new account on the account handle. False on failure or exception.
			blnReturn = SqsNewAccount(mintAccountID, strLedger, strAccount)

		Catch ex As Exception

		End Try

        Return blnReturn

	End Function

	''' <summary>
	''' Stops at the first rejected item and returns False. Items already set stay set. The title
	''' is always sent; empty optional strings are skipped.
	''' </summary>
	Public Function ssSetAccountBasicItems(ByVal strTitle As String, Optional ByVal strInputAllowed As String = "", Optional ByVal strCurrency As String = "", Optional ByVal shtAccess As Short = 3, Optional ByVal strDetailStatus As String = "O", Optional ByVal strExternalAlloc As String = "N") As Boolean

		' Each item goes to mintAccountID, so ssGetAccount or ssNewAccount should have prepared
		' that handle.
		Dim blnReturn As Boolean = False

		Try

			' A rejected title returns False before any optional item is tried.
			If SqsSetAccountItem(mintAccountID, QC_TITLE, strTitle) = False Then
				Return False
			End If
			If strInputAllowed <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_INPUTALLOWED, strInputAllowed) = False Then
					Return False
				End If
			End If
			If strCurrency <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_CURRENCY, strCurrency) = False Then
					Return False
				End If
			End If
			' An access value of 3 is never sent, so passing 3 leaves the engine's own access
			' value.
			If shtAccess <> 3 Then
				' ToString gives plain decimal text, so -1 goes out as "-1".
				If SqsSetAccountItem(mintAccountID, QC_ACCESS, shtAccess.ToString) = False Then
					Return False
				End If
			End If
			' The defaults "O" and "N" are sent unless the caller passes an empty string.
			If strDetailStatus <> "" Then
				' Detail status is tried before external allocation. A rejection here leaves the
				' external allocation unsent.
				If SqsSetAccountItem(mintAccountID, QC_DETAILSTATUS, strDetailStatus) = False Then
					Return False
				End If
			End If
			If strExternalAlloc <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_EXTERNALALLOC, strExternalAlloc) = False Then
					Return False
				End If
			End If

			blnReturn = True

		Catch ex As Exception

		End Try

		Return blnReturn

	End Function

	''' <summary>
	''' Address name, first line and post town are always sent; each other field is sent only when
	''' non-empty. The first rejected item ends the call with False.
	''' </summary>
	Public Function ssSetAccountAddressItems(ByVal strAddressName As String, ByVal strADDRESS1 As String,
											 ByVal strPostTown As String, Optional ByVal strAddressFormat As String = "GB",
											 Optional ByVal strPrename As String = "", Optional ByVal strAddress2 As String = "",
											 Optional ByVal strAddress3 As String = "", Optional ByVal strCounty As String = "",
											 Optional ByVal strCountry As String = "", Optional ByVal strPostCode1 As String = "",
											 Optional ByVal strPostCode2 As String = "", Optional ByVal strContact As String = "",
											 Optional ByVal strSalutation As String = "", Optional ByVal strTaxCtryCode As String = "GB",
											 Optional ByVal strTaxNumber As String = "", Optional ByVal strPhone As String = "",
											 Optional ByVal strEmail As String = "", Optional ByVal strFax As String = "") As Boolean

		' Items go to mintAccountID in a fixed order: name, first line, town, format, then the
		' optional fields. The first rejection stops the rest.
		Dim blnReturn As Boolean = False

		Try

			' The three required address items are sent even when empty. Only the engine can
			' reject them.
			If SqsSetAccountItem(mintAccountID, QC_ADDRESSNAME, strAddressName) = False Then
				Return False
			End If
			If SqsSetAccountItem(mintAccountID, QC_ADDRESS1, strADDRESS1) = False Then
				Return False
			End If
			' The post town is upper-cased before it is sent.
			If SqsSetAccountItem(mintAccountID, QC_POSTTOWN, UCase(strPostTown)) = False Then
				Return False
			End If
			' The default "GB" means the address format is sent on every call unless the caller
			' passes an empty string.
			If strAddressFormat <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_ADDRESSFORMAT, strAddressFormat) = False Then
					Return False
				End If
			End If

			' The optional fields below follow one pattern: empty strings are skipped, and
			' anything else is sent as given.
			If strPrename <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_PRENAME, strPrename) = False Then
					Return False
				End If
			End If
			If strAddress2 <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_ADDRESS2, strAddress2) = False Then
					Return False
				End If
			End If
			If strAddress3 <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_ADDRESS3, strAddress3) = False Then
					Return False
				End If
			End If
			If strCounty <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_COUNTY, strCounty) = False Then
					Return False
				End If
			End If
			If strCountry <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_COUNTRY, strCountry) = False Then
					Return False
				End If
			End If
			If strPostCode1 <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_POSTCODE1, strPostCode1) = False Then
					Return False
				End If
			End If
			If strPostCode2 <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_POSTCODE2, strPostCode2) = False Then
					Return False
				End If
			End If
			If strContact <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_CONTACT, strContact) = False Then
					Return False
				End If
			End If
			If strSalutation <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_SALUTATION, strSalutation) = False Then
					Return False
				End If
			End If
			' Like the address format, this defaults to "GB", so it is sent unless the caller
			' passes an empty string.
			If strTaxCtryCode <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_TAXCTRYCODE, strTaxCtryCode) = False Then
					Return False
				End If
			End If
			If strTaxNumber <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_TAXNUMBER, strTaxNumber) = False Then
					Return False
				End If
			End If
			If strPhone <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_TELEPHONE, strPhone) = False Then
					Return False
				End If
			End If
			If strEmail <> "" Then
				' 2475 is QC_EMAILADDRESS, not QC_EMAIL.
				If SqsSetAccountItem(mintAccountID, QC_EMAILADDRESS, strEmail) = False Then
					Return False
				End If
			End If
			If strFax <> "" Then
				If SqsSetAccountItem(mintAccountID, QC_FAXNO, strFax) = False Then
					Return False
				End If
			End If

			' True only after every item that was sent has been accepted.
			blnReturn = True

		Catch ex As Exception

		End Try

		Return blnReturn

	End Function

	''' <summary>
	''' Needs an open account handle. The result is returned as the engine reports it.
	''' </summary>
	Public Function ssUpdateAccount() As Boolean

		Dim blnReturn As Boolean = False

		Try

			' Result of the engine update on the current account handle. False on exception.
			blnReturn = SqsUpdateAccount(mintAccountID)

		Catch ex As Exception

		End Try

        Return blnReturn

	End Function

	''' <summary>
	''' mintAccountID keeps its value after the close. Account methods called afterwards still pass
	''' that handle, so open a new one with ssOpenAccount first.
	''' </summary>
	Public Function ssCloseAccount() As Boolean

		Dim blnReturn As Boolean = False

		Try

			' An exception here leaves blnReturn False.
			blnReturn = SqsCloseAccount(mintAccountID)

		Catch ex As Exception

		End Try

        Return blnReturn

	End Function

	''' <summary>
	''' Needs a database handle. Returns 0 if an exception occurs.
	''' </summary>
	Public Function ssStartAlloc() As Integer

		' Cleared first, so an exception from SqsAllocOpen returns 0. Any earlier allocation
		' handle is overwritten without being closed.
		mintAllocID = 0

		Try

			' Without a prior ssConnect, this passes mintDBID as 0.
			mintAllocID = SqsAllocOpen(mintDBID)

		Catch ex As Exception

		End Try

		Return mintAllocID

	End Function

	''' <summary>
	''' Has no Try, so DLL or conversion exceptions reach the caller. Under Option Strict Off the
	''' Object arguments are converted to String for the ByRef parameters. The criteria go in as the
	''' where clause with an empty order-by, and the engine's short result is returned unchanged.
	''' </summary>
	Public Function ssAllocSelectDetails(ByVal strNom As Object, ByVal strAcc As Object, ByVal strCriteria As Object) As Short

        ' The -1 starting value is always overwritten when the call returns. Because there is no
        ' Try, an exception leaves this method instead of returning -1.
        Dim shtReturn As Short = -1

        ' The order-by string is always empty.
        shtReturn = SqsAllocSelectDetails(mintAllocID, strNom, strAcc, strCriteria, "")

        Return shtReturn

	End Function

	''' <summary>
	''' Row r is passed through unchanged as a Short, so row numbers must fit from -32768 to 32767
	''' before the call.
	''' </summary>
	Public Function ssAllocateRow(ByVal r As Short) As Boolean

		Dim blnReturn As Boolean = False

		' This wrapper always passes True, so it can only mark a row as allocated.
		blnReturn = SqsAllocateRow(mintAllocID, r, True)

		Return blnReturn

	End Function

	''' <summary>
	''' Posts whatever rows were marked on mintAllocID through ssAllocateRow.
	''' </summary>
	Public Function ssAllocPost() As Boolean

		Dim blnReturn As Boolean = False

		' Has no Try, so exceptions from the engine call reach the caller.
		blnReturn = SqsAllocPost(mintAllocID)

		Return blnReturn

	End Function

	''' <summary>
	''' Has no Try, and mintAllocID keeps its value after the close. Call ssStartAlloc again before
	''' further allocation work.
	''' </summary>
	Public Function ssCloseAlloc() As Boolean

		Dim blnReturn As Boolean = False

		blnReturn = SqsAllocClose(mintAllocID)

		Return blnReturn

	End Function

	''' <summary>
	''' Returns an empty string when the engine reports error number 0. Has no Try.
	''' </summary>
	Public Function ssGetVBErrorText() As String

		' Empty means the engine reported error number 0. There is no Try, so a DLL exception
		' reaches the caller.
		Dim strReturn As String = ""

		' The error number is read first. The text is fetched only when that number is non-zero.
		If SqsGetErrorNumber() <> 0 Then
			strReturn = SqsGetVBErrorText()
		End If

		Return strReturn

	End Function

End Class
