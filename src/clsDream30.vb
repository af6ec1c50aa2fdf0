' Wraps the DrmExt.dll ledger interface for .NET callers. It declares the DLL entry points and the
' numeric table, field, option and validation codes they take. It also provides ss-prefixed
' methods that keep the DLL handles in private fields between calls. ssConnect yields the database
' handle, and ssStartInput, ssOpenAccount and ssStartAlloc each pass it on to open their own
' handle; the document, account and allocation methods then act on those stored handles. Most
' wrappers catch every exception and report failure as False, 0 or an empty string, so callers
' must test return values rather than expect exceptions.
#Region " Imports "

#End Region

''' <summary>
''' Each instance holds a single database, input, account and allocation handle plus one remembered
''' document type. Working on two documents or two accounts at once therefore needs two instances,
''' because a second ssStartInput or ssOpenAccount overwrites the stored handle of the first.
''' </summary>
Public Class clsDream30

#Region " Local Private Variables "
    ''' <summary>
    ''' Database handle returned by SqsConnectDB, with 0 meaning no connection. ssStartInput,
    ''' ssOpenAccount and ssStartAlloc pass it to the DLL, so they only get a real handle after
    ''' ssConnect has returned non-zero.
    ''' </summary>
    Private mintDBID As Integer
    ''' <summary>
    ''' Input handle from SqsOpenInput, passed by every option and document method. ssStopInput sets
    ''' it back to 0 after closing. Until ssStartInput succeeds, those methods send 0 to the DLL.
    ''' </summary>
    Private mintInputID As Integer
    ''' <summary>
    ''' Account handle from SqsOpenAccount. ssGetAccount, ssNewAccount, both item setters,
    ''' ssUpdateAccount and ssCloseAccount all act on this single value.
    ''' </summary>
    Private mintAccountID As Integer
    ''' <summary>
    ''' Allocation handle from SqsAllocOpen, shared by every allocation method from
    ''' ssAllocSelectDetails to ssCloseAlloc. It stays 0 if ssStartAlloc fails or throws.
    ''' </summary>
    Private mintAllocID As Integer
    ''' <summary>
    ''' Document type remembered by ssOpenDocument and ssStartDocument. ssPost uses it as the prefix
    ''' of the reference it returns, so the prefix comes from whichever of those two ran last,
    ''' whether or not its DLL calls succeeded.
    ''' </summary>
    Private mstrDocType As String
#End Region

#Region " Declarations & Enum "
    ''' <summary>
    ''' The ss methods in this class pass only the private m-prefixed handles to the DLL. Assigning
    ''' these public fields therefore does not change which database, input or account those methods
    ''' act on; they matter only to callers that invoke the declared DLL functions directly.
    ''' </summary>
    Public SqsDB As Integer                         ' HANDLE: Database object handle
    Public SqsInput As Integer                      ' HANDLE: Transaction input object handle
    Public SqsAccount As Integer                    ' HANDLE: Account object handle
    Public SqsCurrencyRates As Integer              ' HANDLE: Currency rates object handle
    Public SqsPOrder As Integer                     ' HANDLE: Purchase Order object handle

    '      GetPosStr and dbSeekPos Constants
    '      =================================
    '      Real table constants
    Public Const QT_ABAL As Short = &H3E9
    ''' <summary>
    ''' Table identifiers continue in steps of one from QT_ABAL at &amp;H3E9 up to QT_KEYLISTKEY at
    ''' &amp;H426. They are declared Short to match the TableID parameter of SqsOpenTable.
    ''' </summary>
    Public Const QT_APBAL As Short = &H3EA
    Public Const QT_ACCOUNT As Short = &H3EB
    Public Const QT_ACCTKEYS As Short = &H3EC
    Public Const QT_ALLOCATION As Short = &H3ED
    Public Const QT_BANKACCT As Short = &H3EE
    Public Const QT_BANKDETS As Short = &H3EF
    Public Const QT_COMMENTS As Short = &H3F0
    Public Const QT_DCURRENCY As Short = &H3F1
    Public Const QT_MCURRENCY As Short = &H3F2
    Public Const QT_DETAILS As Short = &H3F3
    Public Const QT_DOCTYPE As Short = &H3F4
    Public Const QT_DOCTYPERANGE As Short = &H3F5
    Public Const QT_DOCUMENT As Short = &H3F6
    Public Const QT_DTCOLUMN As Short = &H3F7
    Public Const QT_DTEDIT As Short = &H3F8
    Public Const QT_DTSTATIC As Short = &H3F9
    Public Const QT_DTRELATIONS As Short = &H3FA
    Public Const QT_GROUP As Short = &H3FB
    Public Const QT_GROUPRANGE As Short = &H3FC
    Public Const QT_DKEYS As Short = &H3FD
    Public Const QT_MKEYS As Short = &H3FE
    Public Const QT_LEDGER As Short = &H3FF
    Public Const QT_MESSAGES As Short = &H400
    Public Const QT_NAMEACCOUNT As Short = &H401
    Public Const QT_NAMEBANKINFO As Short = &H402
    Public Const QT_NAMETERMS As Short = &H403
    Public Const QT_NAMETURNOVER As Short = &H404
    Public Const QT_NBAL As Short = &H405
    Public Const QT_NPBAL As Short = &H406
    Public Const QT_NOMINAL As Short = &H407
    Public Const QT_NOMKEYS As Short = &H408
    Public Const QT_PARAMNUMS As Short = &H409
    Public Const QT_PAYLIST As Short = &H40A
    Public Const QT_PAYLISTDET As Short = &H40B
    Public Const QT_PERIOD As Short = &H40C
    Public Const QT_TAXACCOUNT As Short = &H40D
    Public Const QT_USER As Short = &H40E
    Public Const QT_USERGROUP As Short = &H40F
    Public Const QT_IMPDOCUMENT As Short = &H410
    Public Const QT_IMPDETAILS As Short = &H411
    Public Const QV_PAYLISTSEL As Short = &H412
    Public Const QT_TBSEL As Short = &H413
    Public Const QT_SUBCONTRACT As Short = &H414
    Public Const QT_CRDETAILS As Short = &H415
    Public Const QT_USERGROUPMENU As Short = &H416
    Public Const QT_MKEYVALUES As Short = &H417
    Public Const QT_M_IMFOLDERS As Short = &H418
    Public Const QT_M_IMIMAGES As Short = &H419
    Public Const QT_PERBAL As Short = &H41A
    Public Const QT_KEYTITLES As Short = &H41B
    Public Const QT_V_NOMKEYS As Short = &H41C
    Public Const QT_V_ACCTKEYS As Short = &H41D
    Public Const QT_BUDGET As Short = &H41E
    Public Const QT_NPBUDGET As Short = &H41F
    Public Const QT_UGACCESS As Short = &H420
    Public Const QT_HIERROOTS As Short = &H421
    Public Const QT_HIERARCHY As Short = &H422

    ''' <summary>
    ''' The table numbering carries on unbroken through these report and key-list tables, so a new
    ''' table constant placed at the end would follow QT_KEYLISTKEY.
    ''' </summary>
    Public Const QT_QRCOLUMN As Short = &H423
    Public Const QT_REPORT As Short = &H424

    Public Const QT_KEYLIST As Short = &H425
    Public Const QT_KEYLISTKEY As Short = &H426
    '      Control Constants
    '      =================

    Public Const QC_ACCCURRENCY As Short = &H7D1
    ''' <summary>
    ''' Field identifiers passed as ItemID or Field to the item, row-item and account-item calls.
    ''' The list is ordered by name, not by value, so some numbers sit out of sequence:
    ''' QC_ADDRESSFORMAT is &amp;H8C4 and QC_BUDGET is &amp;H8C5 amid values in the &amp;H7D0 range.
    ''' A new constant therefore needs its value checked against the whole list, not just its
    ''' neighbours.
    ''' </summary>
    Public Const QC_ACCESS As Short = &H7D2
    Public Const QC_ACCOUNT As Short = &H7D3
    Public Const QC_ACCOUNTNUMBER As Short = &H7D4
    Public Const QC_ACCOUNTRANGE As Short = &H7D5
    Public Const QC_ACCOUNTTYPE As Short = &H7D6
    Public Const QC_ADDRESSFORMAT As Short = &H8C4
    Public Const QC_ADDRESSNAME As Short = &H7D7
    Public Const QC_ADDRESS1 As Short = &H7D8
    Public Const QC_ADDRESS2 As Short = &H7D9
    Public Const QC_ADDRESS3 As Short = &H7DA
    Public Const QC_ALLOCATION As Short = &H7DB
    Public Const QC_ALLOCDATE As Short = &H7DC
    Public Const QC_AMOUNT As Short = &H7DD
    Public Const QC_AMOUNTTEXT As Short = &H7DE
    Public Const QC_AUTOMATIC As Short = &H7DF
    Public Const QC_BALANCE As Short = &H7E0
    Public Const QC_BANKACCT As Short = &H7E1
    Public Const QC_BANKNAME As Short = &H7E2
    Public Const QC_BANKTYPE As Short = &H7E3
    Public Const QC_BOXMILLIONS As Short = &H7E4
    Public Const QC_BOXHUNTHOU As Short = &H7E5
    Public Const QC_BOXTENTHOU As Short = &H7E6
    Public Const QC_BOXTHOUSANDS As Short = &H7E7
    Public Const QC_BOXHUNDREDS As Short = &H7E8
    Public Const QC_BOXTENS As Short = &H7E9
    Public Const QC_BOXUNITS As Short = &H7EA
    Public Const QC_BOXPENCE As Short = &H7EB
    Public Const QC_BUDGET As Short = &H8C5
    Public Const QC_CALCDISCOUNTS As Short = &H7EC
    Public Const QC_CHANGEID As Short = &H8CB
    Public Const QC_COLUMNNAME As Short = &H7ED
    Public Const QC_COMBINEREMIT As Short = &H7EE
    Public Const QC_COMMID As Short = &H7EF
    Public Const QC_COMMTEXT As Short = &H7F0
    Public Const QC_CONTACT As Short = &H7F1
    Public Const QC_COUNTRY As Short = &H7F2
    Public Const QC_COUNTY As Short = &H7F3
    Public Const QC_CREDITLIMIT As Short = &H7F4
    Public Const QC_CURRENCY As Short = &H7F5
    Public Const QC_DESCRIPTION As Short = &H7F6
    Public Const QC_DETAILSTATUS As Short = &H7F7
    Public Const QC_DETCOUNT As Short = &H7F8
    Public Const QC_DISCOUNT As Short = &H7F9
    Public Const QC_DOCCOUNT As Short = &H7FA
    Public Const QC_DOCCURRENCY As Short = &H7FB
    Public Const QC_DOCDATE As Short = &H7FC
    Public Const QC_DOCNUM As Short = &H7FD
    Public Const QC_DOCTYPE As Short = &H7FE
    Public Const QC_DUEDATE As Short = &H7FF
    Public Const QC_ENDDATE As Short = &H800
    Public Const QC_EXTERNALALLOC As Short = &H801
    Public Const QC_FACTORACCOUNT As Short = &H802
    Public Const QC_FACTORLEDGER As Short = &H803
    Public Const QC_FAXNO As Short = &H804
    Public Const QC_FIRSTNUMBER As Short = &H805
    Public Const QC_FROMACCOUNT As Short = &H806
    Public Const QC_FROMITEM As Short = &H807
    Public Const QC_GROUPNAME As Short = &H808
    Public Const QC_GROUPTYPE As Short = &H809
    Public Const QC_IM_FOLDERNUM As Short = &H8BA
    Public Const QC_IM_FOLDERNAME As Short = &H8BB
    Public Const QC_IM_COMMENTID As Short = &H8BC
    Public Const QC_IM_IMAGEID As Short = &H8BD
    Public Const QC_IM_PAGEID As Short = &H8BE
    Public Const QC_INC_EXCLUDE As Short = &H80A
    Public Const QC_INPUTALLOWED As Short = &H8E9
    Public Const QC_INPUTDATE As Short = &H80B
    Public Const QC_INPUTTIME As Short = &H8D1
    Public Const QC_KEYFIELD As Short = &H80C
    Public Const QC_KEYLEDGER As Short = &H80D
    Public Const QC_KEYNAME As Short = &H80E
    Public Const QC_KEYVALUE As Short = &H80F
    Public Const QC_LASTNUMBER As Short = &H810
    Public Const QC_LASTSHEET As Short = &H811
    Public Const QC_LEDGER As Short = &H812
    Public Const QC_LINENUM As Short = &H813
    Public Const QC_MEDIADATE As Short = &H814
    Public Const QC_MEDIATYPE As Short = &H815
    Public Const QC_MESSAGENUM As Short = &H816
    Public Const QC_MESSAGETEXT As Short = &H817
    Public Const QC_MNEMONIC As Short = &H818
    Public Const QC_NEXTNUMBER As Short = &H819
    Public Const QC_NOMCURRENCY As Short = &H81A
    Public Const QC_NODP As Short = &H81B
    Public Const QC_NOMINAL As Short = &H81C
    Public Const QC_PARAMKEY As Short = &H81D
    Public Const QC_PARAMVALUE As Short = &H81E
    ''' <summary>
    ''' QC_PAYLIST is &amp;H820 while QC_PARAMVALUE is &amp;H81E, so &amp;H81F has no constant in
    ''' this list. The same kind of gap appears before QC_SALUTATION at &amp;H82F.
    ''' </summary>
    Public Const QC_PAYLIST As Short = &H820
    Public Const QC_PERIOD As Short = &H821
    Public Const QC_PERIODEND As Short = &H822
    Public Const QC_POSTCODE1 As Short = &H823
    Public Const QC_POSTCODE2 As Short = &H824
    Public Const QC_POSTTOWN As Short = &H825
    Public Const QC_PRENAME As Short = &H826
    Public Const QC_RANGE As Short = &H827
    Public Const QC_RANGETYPE As Short = &H828
    Public Const QC_RATE As Short = &H829
    Public Const QC_REFNO As Short = &H82A
    Public Const QC_REVERSAL As Short = &H82B
    Public Const QC_REVERSALN As Short = &H82C
    Public Const QC_RSCOMMENT As Short = &H82D
    Public Const QC_SALUTATION As Short = &H82F
    Public Const QC_SHEETNUM As Short = &H830
    Public Const QC_SHOWTURNOVER As Short = &H831
    Public Const QC_SHOWUSERVALUE As Short = &H832
    Public Const QC_SORTCODE As Short = &H833
    Public Const QC_SQSUSERGROUP As Short = &H834
    Public Const QC_STARTDATE As Short = &H835
    Public Const QC_STATUS As Short = &H836
    Public Const QC_SYMBOL As Short = &H837
    Public Const QC_TABORDER As Short = &H8C6
    Public Const QC_TAXCTRYCODE As Short = &H838
    Public Const QC_TAXCODE As Short = &H839
    Public Const QC_TAXNUMBER As Short = &H83A
    Public Const QC_TAXRATE As Short = &H83B
    Public Const QC_TAXSTATUS As Short = &H83C
    Public Const QC_TELEPHONE As Short = &H83D
    Public Const QC_TERMDAYS As Short = &H83E
    Public Const QC_TERMMONTHS As Short = &H83F
    Public Const QC_TERMRATE As Short = &H840
    Public Const QC_TERMS As Short = &H841
    Public Const QC_TERMTYPE As Short = &H842
    Public Const QC_TITLE As Short = &H843
    Public Const QC_TOACCOUNT As Short = &H844
    Public Const QC_TOITEM As Short = &H845
    Public Const QC_TRANSDATE As Short = &H846
    Public Const QC_TRANSTYPE As Short = &H847
    Public Const QC_TURNOVER As Short = &H848
    Public Const QC_TYPE As Short = &H849
    Public Const QC_USERID As Short = &H84A
    Public Const QC_USERREF As Short = &H84B
    Public Const QC_USERVALUE As Short = &H84C
    Public Const QC_VALUE As Short = &H84D
    Public Const QC_XACCOUNT As Short = &H84E
    Public Const QC_XLEDGER As Short = &H84F
    Public Const QC_YEARCODE As Short = &H850

    ''' <summary>
    ''' The QC_IMP fields form one consecutive block from &amp;H851 to &amp;H867. They repeat the
    ''' names of plain fields above but with their own numbers, so an imported item and its plain
    ''' counterpart are never addressed by the same value.
    ''' </summary>
    Public Const QC_IMPACCCURRENCY As Short = &H851
    Public Const QC_IMPACCOUNT As Short = &H852
    Public Const QC_IMPALLOCATION As Short = &H853
    Public Const QC_IMPCOMMID As Short = &H854
    Public Const QC_IMPDESCRIPTION As Short = &H855
    Public Const QC_IMPDETAILSTATUS As Short = &H856
    Public Const QC_IMPDISCOUNT As Short = &H857
    Public Const QC_IMPDOCCURRENCY As Short = &H858
    Public Const QC_IMPDOCDATE As Short = &H859
    Public Const QC_IMPDOCNUM As Short = &H85A
    Public Const QC_IMPDOCTYPE As Short = &H85B
    Public Const QC_IMPDUEDATE As Short = &H85C
    Public Const QC_IMPINPDATE As Short = &H85D
    Public Const QC_IMPNOMCURRENCY As Short = &H85E
    Public Const QC_IMPNOMINAL As Short = &H85F
    Public Const QC_IMPPERIOD As Short = &H860
    Public Const QC_IMPREFNO As Short = &H861
    Public Const QC_IMPUSERID As Short = &H862
    Public Const QC_IMPUSERVALUE As Short = &H863
    Public Const QC_IMPVALUE As Short = &H864
    ' Note that these 2 field numbers are shared by 3 DT-specific fields...
    Public Const QC_IMPXACCOUNT As Short = &H865
    Public Const QC_IMPXLEDGER As Short = &H866
    '& of multiple-context field numbers type 1...
    Public Const QC_IMPYEARCODE As Short = &H867

    ' Multiple context field numbers type 2...
    Public Const QC_CERTTYPE As Short = &H868
    ''' <summary>
    ''' The certificate, insurance and retention groups are numbered consecutively from &amp;H868 to
    ''' &amp;H873. The QC_INSEL group is the exception: it sits at &amp;H8BF to &amp;H8C3, away from
    ''' the matching QC_INS values.
    ''' </summary>
    Public Const QC_CERTNUM As Short = &H869
    Public Const QC_CERTSTARTDATE As Short = &H86A
    Public Const QC_CERTEXPDATE As Short = &H86B

    Public Const QC_INSELCOMPNAME As Short = &H8BF
    Public Const QC_INSELPOLICYNUM As Short = &H8C0
    Public Const QC_INSELAMOUNT As Short = &H8C1
    Public Const QC_INSELEXPDATE As Short = &H8C2
    Public Const QC_INSELEVIDENCE As Short = &H8C3

    Public Const QC_INSCOMPNAME As Short = &H86C
    Public Const QC_INSPOLICYNUM As Short = &H86D
    Public Const QC_INSAMOUNT As Short = &H86E
    Public Const QC_INSEXPDATE As Short = &H86F
    Public Const QC_INSEVIDENCE As Short = &H870

    Public Const QC_RETMETHOD As Short = &H871
    Public Const QC_RETRATE As Short = &H872
    Public Const QC_RETLIMIT As Short = &H873

    '      Control ranges for selected GetPos functions...
    Public Const QC_DX As Short = &H874
    ''' <summary>
    ''' These layout codes run on consecutively from &amp;H874 to &amp;H89C, directly after the
    ''' retention fields.
    ''' </summary>
    Public Const QC_DY As Short = &H875
    Public Const QC_DWIDTH As Short = &H876
    Public Const QC_DHEIGHT As Short = &H877
    Public Const QC_HEADHEIGHT As Short = &H878
    Public Const QC_FOOTHEIGHT As Short = &H879
    Public Const QC_BARHEIGHT As Short = &H87A
    Public Const QC_COLUMNPOS As Short = &H87B
    Public Const QC_JUSTIFICATION As Short = &H87C
    Public Const QC_CELLPLACES As Short = &H87D
    Public Const QC_HEADING As Short = &H87E
    Public Const QC_FORMAT As Short = &H87F
    Public Const QC_EXTENT As Short = &H880
    Public Const QC_DTYPE As Short = &H881
    Public Const QC_MODE As Short = &H882
    Public Const QC_DISPONLY As Short = &H883
    Public Const QC_HIDDEN As Short = &H884
    Public Const QC_CRDOCTYPE As Short = &H885
    Public Const QC_DATEW As Short = &H886
    Public Const QC_DOCTW As Short = &H887
    Public Const QC_DOCNW As Short = &H888
    Public Const QC_DESCW As Short = &H889
    Public Const QC_DVALW As Short = &H88A
    Public Const QC_CVALW As Short = &H88B
    Public Const QC_RTOTW As Short = &H88C
    Public Const QC_COLH As Short = &H88D
    Public Const QC_CONTENTS As Short = &H88E
    Public Const QC_XPOS As Short = &H88F
    Public Const QC_YPOS As Short = &H890
    Public Const QC_XEXT As Short = &H891
    Public Const QC_YEXT As Short = &H892
    Public Const QC_POUNDSIGN As Short = &H893
    Public Const QC_LFHEIGHT As Short = &H894
    Public Const QC_LFWEIGHT As Short = &H895
    Public Const QC_LFITALIC As Short = &H896
    Public Const QC_LFFACENAME As Short = &H897
    Public Const QC_MESSAGE As Short = &H898
    Public Const QC_ORIENT As Short = &H899
    Public Const QC_PAGECOUNT As Short = &H89A
    Public Const QC_BITMAP As Short = &H89B
    Public Const QC_FILENAME As Short = &H89C

    '      Derived Field constants
    Public Const QC_DTDOCNAME As Short = &H89D
    ''' <summary>
    ''' The QC_DT group continues the sequence from &amp;H89D to &amp;H8A8 and is followed straight
    ''' away by QC_ITEMID at &amp;H8A9.
    ''' </summary>
    Public Const QC_DTTYPE As Short = &H89E
    Public Const QC_DTNOMINAL As Short = &H89F
    Public Const QC_DTACCOUNT As Short = &H8A0
    Public Const QC_DTVALUE As Short = &H8A1
    Public Const QC_DTQTY As Short = &H8A2
    Public Const QC_DTDESC As Short = &H8A3
    Public Const QC_DTSEQTYPE As Short = &H8A4
    Public Const QC_DTINTTYPE As Short = &H8A5
    Public Const QC_DTCOLOR As Short = &H8A6
    Public Const QC_DTDOCTYPE As Short = &H8A7
    Public Const QC_DTREGISTER As Short = &H8A8

    Public Const QC_ITEMID As Short = &H8A9
    Public Const QC_MENUTEXT As Short = &H8AA
    Public Const QC_VATDEFCTRYCODE As Short = &H8AB
    Public Const QC_HIGHDATE As Short = &H8AC
    Public Const QC_HIGHYEARCODE As Short = &H8AD
    Public Const QC_HIGHPERIOD As Short = &H8AE

    ''' <summary>
    ''' The sequence continues here up to &amp;H8B9. The folder and image constants declared earlier
    ''' at &amp;H8BA to &amp;H8BE then fill the next slots, which is why they look out of order
    ''' above.
    ''' </summary>
    Public Const QC_MKEYVALUE As Short = &H8AF
    Public Const QC_MKEYENTRIES As Short = &H8B0
    Public Const QC_MKEYSTATE As Short = &H8B1

    Public Const QC_DTREGINPUT As Short = &H8B2
    Public Const QC_DTREGREG As Short = &H8B3

    'Multiuser password control fields - firm/chain level only
    Public Const QC_MKEYVALNAME As Short = &H8B4
    Public Const QC_MKEYVALVALUE As Short = &H8B5
    Public Const QC_MKEYVALTITLE As Short = &H8B6

    Public Const QC_PWEXP As Short = &H8B7
    Public Const QC_PWLASTCHANGE As Short = &H8B8
    Public Const QC_PWLASTPW As Short = &H8B9

    Public Const QC_NODE As Short = &H8C7
    Public Const QC_ROOT As Short = &H8C8
    Public Const QC_PARENT As Short = &H8C9
    Public Const QC_NL1 As Short = &H8CA

    ''' <summary>
    ''' &amp;H8CB is QC_CHANGEID, declared in the alphabetical block above, which is why the
    ''' numbering skips from QC_NL1 to QC_STRING1.
    ''' </summary>
    Public Const QC_STRING1 As Short = &H8CC
    Public Const QC_STRING2 As Short = &H8CD

    ' Global Exchange Rate Rounding
    Public Const QC_WRITEOFFLIMIT As Short = &H8CE
    Public Const QC_WRITEOFFDOCTYPE As Short = &H8CF
    Public Const QC_CURRDIFFDOCTYPE As Short = &H8D0

    Public Const QC_QRCOLNAME As Short = &H8D2
    Public Const QC_QRBASECOL As Short = &H8D3
    Public Const QC_QRFROMPERIOD As Short = &H8D4
    Public Const QC_QRTOPERIOD As Short = &H8D5
    Public Const QC_QRRANGETYPE As Short = &H8D6
    Public Const QC_QRCOLUMNID As Short = &H8D7

    Public Const QC_REPORTNAME As Short = &H8D8
    Public Const QC_COLNUM As Short = &H8D9

    Public Const QC_AUTHID As Short = &H8DA
    Public Const QC_PREVDATE As Short = &H8DB
    Public Const QC_PREVTIME As Short = &H8DC
    Public Const QC_TOLIMIT As Short = &H8DD

    Public Const QC_KEYLIST As Short = &H8DE
    Public Const QC_KEYLISTKEY As Short = &H8DF

    Public Const QC_KEYLISTNUMBER As Short = &H8E0
    Public Const QC_KEYLISTVALUE As Short = &H8E1
    Public Const QC_KEYLISTTEXT As Short = &H8E2

    Public Const QC_DTUSER1 As Short = &H8E3
    Public Const QC_DTUSER2 As Short = &H8E4
    Public Const QC_DTUSER3 As Short = &H8E5

    Public Const QC_USERFIELD1 As Short = &H8E6
    Public Const QC_USERFIELD2 As Short = &H8E7
    Public Const QC_USERFIELD3 As Short = &H8E8
    Public Const QC_STRLEN As Short = &H8EA
    ''' <summary>
    ''' The numbering jumps here from &amp;H8EA to &amp;H92E. Everything from QC_LEDGERL3TYPE onward
    ''' lives in the higher range.
    ''' </summary>
    Public Const QC_LEDGERL3TYPE As Short = &H92E
    ''' <summary>
    ''' QC_2NDLEDGER, QC_2NDACCOUNT and QC_2NDCURRENCY share their values with the QC_L3 constants
    ''' declared further down. ssAddLine writes a line's second account through QC_2NDACCOUNT.
    ''' </summary>
    Public Const QC_2NDLEDGER As Short = &H92F
    Public Const QC_2NDACCOUNT As Short = &H930
    Public Const QC_L3BALTYPE As Short = &H931
    Public Const QC_ACCOUNTREQ As Short = &H932
    Public Const QC_ACCTBALREQ As Short = &H933
    Public Const QC_L3ALLOCATION As Short = &H934
    Public Const QC_ALTHOMEVAL As Short = &H935
    Public Const QC_2NDCURRENCY As Short = &H936
    Public Const QC_ALTHOMEBAL As Short = &H937
    Public Const QC_ALTCURRENCY As Short = &H938
    Public Const QC_COLUMNID As Short = &H939

    Public Const QC_STARTCHAR As Short = &H93A
    Public Const QC_CHARLENGTH As Short = &H93B
    Public Const QC_VARIANCE As Short = &H93C
    Public Const QC_CHECKDUPL As Short = &H93D
    Public Const QC_CURRRATE As Short = &H93E
    Public Const QC_SHADOWLEDGER As Short = &H93F
    Public Const QC_BASECURRENCY As Short = &H940
    Public Const QC_FIXEDRATE As Short = &H941
    Public Const QC_FUNCTION As Short = &H942
    Public Const QC_CRDR As Short = &H943

    ' Address Book
    Public Const QC_UDIL3ACCOUNT As Short = &H944
    Public Const QC_ADDRESSNO As Short = &H945
    Public Const QC_ADDRESSTYPE As Short = &H946
    Public Const QC_POSTCODE As Short = &H947
    Public Const QC_URL As Short = &H948
    Public Const QC_PRIADDRESS As Short = &H949
    Public Const QC_CONTACTCOMMENT As Short = &H94A
    Public Const QC_TELEPHONE2 As Short = &H94B
    Public Const QC_MOBILE As Short = &H94C
    Public Const QC_HOMEPHONE As Short = &H94D
    Public Const QC_EMAIL As Short = &H94E
    Public Const QC_ADDRESSFORMAT2 As Short = &H94F
    Public Const QC_SEQUENCENO As Short = &H950
    Public Const QC_DEFAULTADDRESS As Short = &H951
    Public Const QC_OWNERADDRESS As Short = &H952
    Public Const QC_CONTACTTITLE As Short = &H953
    Public Const QC_FIRSTNAME As Short = &H954
    Public Const QC_SURNAME As Short = &H955
    Public Const QC_JOBTITLE As Short = &H956
    Public Const QC_CONTACTID As Short = &H957
    Public Const QC_DEPARTMENT As Short = &H958
    Public Const QC_BASECOLONLY As Short = &H959

    Public Const QC_LANGUAGE As Short = &H95A
    Public Const QC_COLTYPE As Short = &H95B
    Public Const QC_FROMPERIOD As Short = &H95C
    Public Const QC_COMPANYRANGES As Short = &H95D

    ' Order Entitlement - to Check if an order can be Invoiced or Paid
    Public Const QC_ORDTYPE As Short = &H95E
    Public Const QC_ORDNUM As Short = &H95F
    Public Const QC_ORDDATE As Short = &H960
    Public Const QC_ADDCODE As Short = &H961

    Public Const QC_DELADDCODE As Short = &H962
    'Document grid view fields
    Public Const QC_PRODUCT As Short = &H963
    Public Const QC_ORDQTY As Short = &H964
    Public Const QC_INVQTY As Short = &H965
    Public Const QC_UNITPRICE As Short = &H966
    Public Const QC_TOTALPRICE As Short = &H967
    Public Const QC_DESCTYPE As Short = &H968

    Public Const QC_FULLDESCTYPE As Short = &H969
    Public Const QC_FULLDESC As Short = &H96A
    Public Const QC_ORDLEDGER As Short = &H96B
    Public Const QC_ORDACCOUNT As Short = &H96C

    ''' <summary>
    ''' &amp;H96D and &amp;H96E have no constant between QC_ORDACCOUNT and QC_COMMITMENTTYPE.
    ''' </summary>
    Public Const QC_COMMITMENTTYPE As Short = &H96F
    Public Const QC_FUTUREPERIODS As Short = &H970
    Public Const QC_PARAMGROUP As Short = &H971

    Public Const QC_PARAMSTRING As Short = &H972
    Public Const QC_PARAMCHAR As Short = &H973
    Public Const QC_PARAMShort As Short = &H974
    Public Const QC_PARAMDECIMAL As Short = &H975
    Public Const QC_PARAMDATE As Short = &H976
    Public Const QC_PARAMTIME As Short = &H977
    Public Const QC_GENDOCTYPE As Short = &H978
    Public Const QC_DOCTYPETYPE As Short = &H979
    Public Const QC_PRODUCTTYPE As Short = &H97A

    Public Const QC_ORDREFNUM As Short = &H97B
    Public Const QC_PROPERTYEX As Short = &H97C
    Public Const QC_UDILEDGER As Short = &H97D
    Public Const QC_INVVALUE As Short = &H97E

    Public Const QC_REFCODE As Short = &H97F
    Public Const QC_COMMBUDGET As Short = &H980
    Public Const QC_CONVERTMETHOD As Short = &H981
    Public Const QC_INDEXNAME As Short = &H982
    Public Const QC_VOLUME As Short = &H983
    Public Const QC_WRITEACCESS As Short = &H984
    Public Const QC_BUDGETUSE As Short = &H985
    Public Const QC_RECQTY As Short = &H986
    Public Const QC_REGVALUE As Short = &H987
    Public Const QC_AUTHDATETIME As Short = &H988
    Public Const QC_ISSUEID As Short = &H989
    Public Const QC_ISSUEDATETIME As Short = &H98A
    Public Const QC_RECEIVEID As Short = &H98B
    Public Const QC_RECEIVEDATETIME As Short = &H98C
    Public Const QC_UDIELEMLFUNDERLINE As Short = &H98D
    Public Const QC_UDIELEMLFSTRIKEOUT As Short = &H98E
    Public Const QC_UDIELEMLFCHARSET As Short = &H98F

    Public Const QC_LOGINNAME As Short = &H990
    Public Const QC_OLDUSERID As Short = &H991
    Public Const QC_OLDAUTHID As Short = &H992

    ''' <summary>
    ''' These three carry exactly the values of QC_2NDLEDGER, QC_2NDACCOUNT and QC_2NDCURRENCY, so
    ''' either name addresses the same field. Changing one value without the other would split names
    ''' that callers may use interchangeably.
    ''' </summary>
    Public Const QC_L3LEDGER As Short = &H92F
    Public Const QC_L3ACCOUNT As Short = &H930
    Public Const QC_L3CURRENCY As Short = &H936
    ''' <summary>
    ''' QC_TRANTYPE at &amp;HA8E lies far above the other field numbers. ssAddLine uses it for the
    ''' per-line transaction type when one is supplied.
    ''' </summary>
    Public Const QC_TRANTYPE As Short = &HA8E

    '      Purely fictitious control numbers reserved for specified
    '      Derived Fields...

    Public Const QC_ACCOUNTCUR As Short = &H1389
    ''' <summary>
    ''' These derived-field numbers start at &amp;H1389, well clear of the table codes near
    ''' &amp;H400 and the field codes below &amp;HA8F, so the ranges cannot collide.
    ''' </summary>
    Public Const QC_NOMINALCUR As Short = &H138A
    Public Const QC_ACCTCURRATE As Short = &H138B
    Public Const QC_HOMEVALUE As Short = &H138C
    Public Const QC_NOMCURRATE As Short = &H138D
    Public Const QC_ACCOUNTTITLE As Short = &H138E
    Public Const QC_NOMINALTITLE As Short = &H138F
    Public Const QC_LEDGERTYPE As Short = &H1390
    Public Const QC_ACCOUNTSTATUS As Short = &H1391
    Public Const QC_NOMINALSTATUS As Short = &H1392

    Public Const QC_HOMECURRNODP As Short = &H1393
    Public Const QC_ACCOUNTCURRNODP As Short = &H1394
    Public Const QC_NOMINALCURRNODP As Short = &H1395

    Public Const QC_ACCOUNTBALANCE As Short = &H1396
    Public Const QC_NOMINALBALANCE As Short = &H1397
    Public Const QC_NOMACCTBALANCE As Short = &H1398

    Public Const QC_ACCOUNTCURRBAL As Short = &H1399
    Public Const QC_NOMINALCURRBAL As Short = &H139A
    Public Const QC_NOMACCTCURRBAL As Short = &H139B

    Public Const QC_BANKTITLE As Short = &H139C

    Public Const QC_2NDLEDGERTYPE As Short = &H139D
    Public Const QC_2NDACCOUNTSTATUS As Short = &H139E
    Public Const QC_2NDACCOUNTCURRNODP As Short = &H139F
    Public Const QC_2NDACCOUNTCUR As Short = &H13A0
    Public Const QC_2NDACCOUNTTITLE As Short = &H13A1
    Public Const QC_2NDACCTCURRATE As Short = &H13A2
    Public Const QC_2NDACCOUNTBAL As Short = &H13A3
    Public Const QC_NOMACCT2NDBAL As Short = &H13A4
    Public Const QC_NOM2NDBAL As Short = &H13A5
    Public Const QC_2NDACCOUNTCURRBAL As Short = &H13A6
    Public Const QC_NOMACCT2NDCURRBAL As Short = &H13A7
    Public Const QC_NOM2NDCURRBAL As Short = &H13A8

    ''' <summary>
    ''' &amp;H13A9 has no constant between QC_NOM2NDCURRBAL and QC_INVOICEADDRESS.
    ''' </summary>
    Public Const QC_INVOICEADDRESS As Short = &H13AA
    Public Const QC_DELIVERYADDRESS As Short = &H13AB
    Public Const QC_ONELINEADDRESS As Short = &H13AC

    ' Extended amounts to include data from Nominal/Account Records
    Public Const QC_NOMPERBUD As Short = &H13AD
    Public Const QC_NOMYTDBUD As Short = &H13AE
    Public Const QC_NOMYERBUD As Short = &H13AF

    Public Const QC_NOMACCPERBUD As Short = &H13B0
    Public Const QC_NOMACCYTDBUD As Short = &H13B1
    Public Const QC_NOMACCYERBUD As Short = &H13B2

    Public Const QC_NOM2NDPERBUD As Short = &H13B3
    Public Const QC_NOM2NDYTDBUD As Short = &H13B4
    Public Const QC_NOM2NDYERBUD As Short = &H13B5

    Public Const QC_NOMACC2NDPERBUD As Short = &H13B6
    Public Const QC_NOMACC2NDYTDBUD As Short = &H13B7
    Public Const QC_NOMACC2NDYERBUD As Short = &H13B8

    Public Const QC_NOMINALUSERVALUE As Short = &H13B9
    Public Const QC_ACCOUNTUSERVALUE As Short = &H13BA
    Public Const QC_NOMACCUSERVALUE As Short = &H13BB

    Public Const QC_2NDUSERVALUE As Short = &H13BC
    Public Const QC_NOM2NDUSERVALUE As Short = &H13BD
    Public Const QC_NOMACC2NDUSERVALUE As Short = &H13BE

    '      ======================================================================

    '      Declarations & Enum For
    '      =======================

    '      SQS - OPTIONS AND OPTION VALUES
    '      ===============================


    '      SQSOP_ERRORS - errors

    Public Const SQSOP_ERRORS As Short = 1
    ''' <summary>
    ''' Each SQSOP_ option number is followed by the values it accepts. SqsSetOption takes the
    ''' option number as mOption and one of those values as OptionValue. The same small values mean
    ''' different things under different options: 1 is SQSOP_REPORTTERRORS under SQSOP_ERRORS but
    ''' SQSOP_SUPPRESSWARNINGS under SQSOP_WARNINGS, so a value must always be paired with its own
    ''' option.
    ''' </summary>
    Public Const SQSOP_SHOWERRORS As Short = 0   '      - show errors
    Public Const SQSOP_REPORTTERRORS As Short = 1           '     - report, dont show errors
    Public Const SQSOP_DONTSHOWERRORS As Short = 2          '     - don't show errors

    '      SQSOP_WARNINGS - warnings

    Public Const SQSOP_WARNINGS As Short = 2
    Public Const SQSOP_SHOWWARNINGS As Short = 0         '      - show warnings
    Public Const SQSOP_SUPPRESSWARNINGS As Short = 1        '     - dont report, dont show warnings
    Public Const SQSOP_REPORTWARNINGS As Short = 2          '     - report, dont show warnings

    '      SQSOP_DISCOUNTS - discounts

    Public Const SQSOP_DISCOUNTS As Short = 3
    Public Const SQSOP_SHOWDISCOUNTS As Short = 0           '     - show discounts
    Public Const SQSOP_SUPPRESSDISCOUNTS As Short = 1       '     - dont show discounts

    '      SQSOP_CURRENCIES - currency handling

    Public Const SQSOP_CURRENCIES As Short = 4
    Public Const SQSOP_SHOWCURRENCIES As Short = 0          '     - show symbols
    Public Const SQSOP_SUPPRESSCURRENCIES As Short = 1      '     - suppress symbols
    Public Const SQSOP_CURRENCIESENTERED As Short = 2       '     - already converted


    '      SQSOP_POST - where do we post to

    Public Const SQSOP_POST As Short = 5
    ''' <summary>
    ''' The values under this option are 0, 1, 2, 4 and 5; no constant is declared for 3.
    ''' </summary>
    Public Const SQSOP_TO_BOOKS As Short = 0                '     - post to nominal books
    Public Const SQSOP_TO_HOLD As Short = 1                 '     - post to on-hold ledger
    Public Const SQSOP_TO_REGISTER As Short = 2             '     - post to a register
    Public Const SQSOP_TO_BOOKS_OR_HOLD As Short = 4
    Public Const SQSOP_TO_TEMPLATE As Short = 5

    '      SQSOP_DATE_FORMAT - preferred date format

    Public Const SQSOP_DATE_FORMAT As Short = 6
    Public Const SQSOP_DATE_INI As Short = 0                '     - get from Getting Started
    Public Const SQSOP_DATE_DB As Short = 1                 '     - get from Company database
    Public Const SQSOP_DATE_DEFINED As Short = 2            '     - defined by user

    '      SQSOP_DATES - date validation

    Public Const SQSOP_DATES As Short = 7
    ''' <summary>
    ''' Unlike the sequential values of the other options, the non-zero date-check values are the
    ''' distinct powers of two 1, 2, 4 and 8. ssSetOptions sends this option twice, once with the
    ''' literal 11 and once with SQSOP_BEFORE_OLD_DAYS.
    ''' </summary>
    Public Const SQSOP_CHECK_ALL_DATES As Short = 0         '     - check date against both current period and today
    Public Const SQSOP_AFTER_PERIOD_END As Short = 1        '     - reject date after end of current period
    Public Const SQSOP_AFTER_TODAY As Short = 2             '     - reject date after today
    Public Const SQSOP_BEFORE_OLD_DAYS As Short = 4         '     - reject date before specified number of days ago
    Public Const SQSOP_BEFORE_PERIOD_START As Short = 8     '     - reject date before netcurrent start date

    '      SQSOP_LISTS - lists

    Public Const SQSOP_LISTS As Short = 8
    Public Const SQSOP_SHOWLISTS As Short = 0               '     - show lists
    Public Const SQSOP_SUPPRESSLISTS As Short = 1           '     - don't show lists

    '      SQSOP_MASTERS - adding new masters

    Public Const SQSOP_MASTERS As Short = 9
    Public Const SQSOP_ADDMASTERS As Short = 0              '     - add new masters if required
    Public Const SQSOP_ADDNOMINALS As Short = 1             '     - add new nominal masters
    Public Const SQSOP_ADDACCOUNTS As Short = 2             '     - add new account masters
    Public Const SQSOP_NOMASTERS As Short = 3               '     - don't add masters

    '      SQSOP_TAXDATES - tax dates

    Public Const SQSOP_TAXDATES As Short = 10
    Public Const SQSOP_VALIDTAXDATES As Short = 0           '     - dates must be in tax period and VAT review period
    Public Const SQSOP_INVALIDTAXDATES As Short = 1         '     - no tax date validation

    '      SQSOP_SIGNREVERSAL - meaning of sign on reversal value

    Public Const SQSOP_SIGNREVERSAL As Short = 11
    Public Const SQSOP_DOSIGNREVERSAL As Short = 0          '     - reversal means flip sign
    Public Const SQSOP_IGNORESIGNREVERSAL As Short = 1      '     - just post the negative value

    '      SQSOP_DOCUMENTCURRENCY - what currency will DocCurrency take by default?

    Public Const SQSOP_DOCUMENTCURRENCY As Short = 12
    Public Const SQSOP_FIRSTLINECURRENCY As Short = 0       '     - first line's currency
    Public Const SQSOP_DOCTYPECURRENCY As Short = 1         '     - currency of the document type
    Public Const SQSOP_SETCURRENCY As Short = 2             '     - set by user
    Public Const SQSOP_NOCURRENCY As Short = 3              '     - set to null

    '      SQSOP_REVERSE_POSTING - is the posting reversed?

    Public Const SQSOP_REVERSE_POSTING As Short = 13
    Public Const SQSOP_DONTREVERSE As Short = 0             '     - do the posting
    Public Const SQSOP_DOREVERSE As Short = 1               '     - reverse the posting
    Public Const SQSOP_REVERSEANDALLOCATE As Short = 2      '     - reverse and allocate off

    '      SQSOP_XREF - show x-references (y/n)

    Public Const SQSOP_XREF As Short = 14
    Public Const SQSOP_SHOWXREF As Short = 0                '     - show x-ref buttons etc
    Public Const SQSOP_SUPPRESSXREF As Short = 1            '     - suppress x-ref stuff
    Public Const SQSOP_NOXREF As Short = 2                  '     - default no x-ref

    '      SQSOP_SOURCE - where is the document coming from?

    Public Const SQSOP_SOURCE As Short = 15
    Public Const SQSOP_FROM_BOOKS As Short = 0              '     - from a ledger's current batch
    Public Const SQSOP_FROM_HOLD As Short = 1               '     - from the on-hold ledger
    Public Const SQSOP_FROM_REGISTER As Short = 2           '     - from a register

    '      SQSOP_BASE_ROW - what base is row number?

    Public Const SQSOP_BASE_ROW As Short = 16
    ''' <summary>
    ''' ssAddLine and ssUpdateDocument pass row numbers to the DLL unchanged. The base this option
    ''' selects therefore decides which line a given row number addresses, and ssSetOptions does not
    ''' set it.
    ''' </summary>
    Public Const SQSOP_BASE_ONE As Short = 0                '     - 1-based
    Public Const SQSOP_BASE_ZERO As Short = 1               '     - 0-based

    '      SQSOP_CLOSED_PERIODS - how are closed periods handled?

    Public Const SQSOP_CLOSED_PERIODS As Short = 17
    Public Const SQSOP_ALLOW_CLOSED_PERIODS As Short = 0    '     - allow them
    Public Const SQSOP_DONT_ALLOW_CLOSED As Short = 1       '     - reject them

    '      SQSOP_EXISTING_DOCUMENT - set lock etc when creating existing docs

    Public Const SQSOP_EXISTING_DOCUMENT As Short = 18
    Public Const SQSOP_SET_ALTERNATE As Short = 0           '     - use alternate balances and set locks etc
    Public Const SQSOP_DONT_SET_ALTERNATE As Short = 1      '     - set as normal document

    '      SQSOP_TEMPLATE - use alternate balances and set locks etc

    Public Const SQSOP_TEMPLATE As Short = 19
    Public Const SQSOP_USE_TEMPLATE As Short = 0            '     - use defaults set by template settings
    Public Const SQSOP_DONT_USE_TEMPLATE As Short = 1       '     - ignore template defaults

    '      SQSOP_TAXSTATUS - validate tax status

    Public Const SQSOP_TAXSTATUS As Short = 20
    Public Const SQSOP_VALIDTAXSTATUS As Short = 0          '     - check tax number if in status 2 or 3
    Public Const SQSOP_INVALIDTAXSTATUS As Short = 1        '     - don't check taxnumber

    '      SQSOP_ALTHOMEVALUES - use customer's alTHome currency

    Public Const SQSOP_ALTHOMEVALUES As Short = 21
    Public Const SQSOP_SETALTHOME As Short = 0              '     - set currency to alTHome
    Public Const SQSOP_DONTSETALTHOME As Short = 1          '     - do not set currency to alTHome

    '      SQSOP_SETPRODUCTINFO - overwrite data already in exchequer.dll?

    Public Const SQSOP_SETPRODUCTINFO As Short = 22
    Public Const SQSOP_SPI_OVERWRITE As Short = 0     '     - overwrite
    Public Const SQSOP_SPI_RETAIN As Short = 1        '     - do not overwrite

    '      SQSOP_SHOWSUPPLIERLIST - show the project handling window?

    Public Const SQSOP_SHOWSUPPLIERLIST As Short = 23
    Public Const SQSOP_SSL_USEDEFAULT As Short = 0          '     - use default
    Public Const SQSOP_SSL_SHOWLIST As Short = 1            '     - show list

    '      SQSOP_DEFINEDSUPPLIERS - do we allow undefined suppliers?

    Public Const SQSOP_DEFINEDSUPPLIERS As Short = 24
    Public Const SQSOP_DS_FORCEDEFINED As Short = 0         '     - force only defined suppliers
    Public Const SQSOP_DS_ALLOWUNDEFINED As Short = 1       '     - allow undefined suppliers

    '      SQSOP_EMPTYDELIVERYDATES - do we enter delivery dates with missing dates?

    Public Const SQSOP_EMPTYDELIVERYDATES As Short = 25
    Public Const SQSOP_EDD_SETTOORDERDATE As Short = 0      '     - set to order date
    Public Const SQSOP_EDD_LEAVEEMPTY As Short = 1          '     - do not set delivery date

    '      SQSOP_CHECKDELIVERYDATES - do we warn on deliveries in past?

    Public Const SQSOP_CHECKDELIVERYDATES As Short = 26
    Public Const SQSOP_CDD_CHECKALLDATES As Short = 0       '     - check all dates
    Public Const SQSOP_CDD_BEFORETODAY As Short = 1         '     - warn only if before today

    '      SQSOP_CREATEROWSTATUS - do we set row status or not?

    Public Const SQSOP_CREATEROWSTATUS As Short = 27
    Public Const SQSOP_CRS_OPENONLY As Short = 0            '     - only open rows
    Public Const SQSOP_CRS_ALLOWANYSTATUS As Short = 1      '     - allow any status

    '      SQSOP_TAXTURNOVER - which currency taxes purchase order balances

    Public Const SQSOP_TAXTURNOVERCURRENCY As Short = 28
    Public Const SQSOP_TTC_ACCEPTASENTERED As Short = 0      '     - account for taxrate in as-entered currency
    Public Const SQSOP_TTC_CONVERTTOHOME As Short = 1        '     - convert value to home currency and account for taxrate
    Public Const SQSOP_TTC_CONVERTTOALTHOME As Short = 2     '     - convert value to alternate home and account for taxrate

    '      SQSOP_SETCOMMITMENTPERIOD - are commitment postings set against delivery date or defined period

    Public Const SQSOP_SETCOMMITMENTPERIOD As Short = 29
    Public Const SQSOP_SCP_DELIVERYDATE As Short = 0     '     - set commitment period based on delivery date
    Public Const SQSOP_SCP_ALLOWTOBESET As Short = 1     '     - allow commitment period to be set (manual mode only)

    '      SQSOP_INVOICEORDERSTATUS - are invoices placed off purchase orders given a defined status

    Public Const SQSOP_INVOICEORDERSTATUS As Short = 30
    Public Const SQSOP_IOS_RECEIVEDORPARTIAL As Short = 0   '     - set orderstatus to received or partial
    Public Const SQSOP_IOS_DEFINED As Short = 1             '     - set orderstatus to what exists in order

    '      SQSOP_ORDERINVOICESUPPLIERS - do invoices placed off purchase orders require a supplier

    Public Const SQSOP_ORDERINVOICESUPPLIERS As Short = 31
    Public Const SQSOP_OIS_CANBEANY As Short = 0            '     - can enter any supplier
    Public Const SQSOP_OIS_MUSTBEONEOFORDER As Short = 1    '     - must be one of supplier or delivery address
    Public Const SQSOP_OIS_MUSTMATCH As Short = 2           '     - supplier must match that of order

    '      SQSOP_ORDERINVOICEAUTHID- Do we keep the auth id throughout the invoice process

    Public Const SQSOP_ORDERINVOICEAUTHID As Short = 32
    Public Const SQSOP_OIA_CANBEANY As Short = 0
    Public Const SQSOP_OIA_MUSTBEONEOFORDER As Short = 1
    Public Const SQSOP_OIA_MUSTMATCH As Short = 2

    '      SQSOP_CHECKFORDUPLICATES - do we check for duplicate document numbers

    Public Const SQSOP_CHECKFORDUPLICATES As Integer = 33
    ''' <summary>
    ''' This option and its values are declared Integer while the earlier SQSOP constants are Short.
    ''' SqsSetOption takes Short, so passing them relies on VB's implicit narrowing; all of these
    ''' values fit, so no overflow arises.
    ''' </summary>
    Public Const SQSOP_CFD_CHECK As Integer = 0               '     - check for duplicates
    Public Const SQSOP_CFD_DONTCHECK As Integer = 1           '     - don't check
    Public Const SQSOP_CFD_CHECK_WITH_ERROR As Integer = 2    '     - check with error

    '	VALIDATION CONSTANTS
    '	====================

    Public Const VALIDATE_ALL As Short = 0
    ''' <summary>
    ''' These codes are passed as nOption to SqsValidate and SqsValidateRow, and as mOption to
    ''' SqsValidatePO and SqsValidatePORow. ssValidate passes only VALIDATE_ALL. ssSetOptions passes
    ''' VALIDATE_INVOICE_ADDRESS and VALIDATE_PRODUCT to SqsSetOption in the option-number position.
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
    ''' <summary>
    ''' From VALIDATE_SUPPLIER onward the codes are Integer rather than Short. They still convert
    ''' implicitly when passed to the Short parameters, since every value is under 25.
    ''' </summary>
    Public Const VALIDATE_SUPPLIER As Integer = 13
    Public Const VALIDATE_PRODUCT As Integer = 14
    Public Const VALIDATE_ORDERSTATUS As Integer = 15
    Public Const VALIDATE_AUTHID As Integer = 16
    Public Const VALIDATE_INVOICE_ADDRESS As Integer = 17
    Public Const VALIDATE_DELIVERY_ADDRESS As Integer = 18
    Public Const VALIDATE_DELIVERY_DATE As Integer = 19
    Public Const VALIDATE_COMMITMENT As Integer = 20
    Public Const VALIDATE_DOCNUMBER As Integer = 21
    Public Const VALIDATE_ORDNUMBER As Integer = 22
    Public Const VALIDATE_COMMITMENT_PERIOD As Integer = 23
    Public Const VALIDATE_COMMITMENT_YEAR As Integer = 24
#End Region

#Region " DLL API Declarations "
    ''' <summary>
    ''' The DLL is loaded on the first call to any of these declarations. A missing DLL or entry
    ''' point surfaces at that call as DllNotFoundException or EntryPointNotFoundException, which
    ''' the Try blocks in most ss methods swallow. With no Ansi or Unicode modifier, Declare
    ''' marshals strings as ANSI, and Boolean marshals as a four-byte Win32 BOOL.
    ''' </summary>
    Public Declare Function SqsInitDBProc Lib "DrmExt.dll" () As Boolean
    Public Declare Function SqsEndDBProc Lib "DrmExt.dll" () As Boolean
    ''' <summary>
    ''' All five connection strings are ByRef, so the DLL may write back into them. ssConnect passes
    ''' its own ByVal parameters here, so any write-back changes only the wrapper's copies and never
    ''' reaches the caller's variables.
    ''' </summary>
    Public Declare Function SqsConnectDB Lib "DrmExt.dll" (ByRef ServerName As String, ByRef DBName As String, ByRef UserName As String, ByRef UserPassword As String, ByRef UserCompany As String) As Integer
    Public Declare Function SqsDisconnectDB Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Boolean
    ''' <summary>
    ''' SqsOpenTable, SqsCreateRecord, SqsSetField and SqsInsertRecord work on table and record
    ''' handles passed by value as Integer. TableID takes the QT_ constants and Field takes the QC_
    ''' constants, both Short.
    ''' </summary>
    Public Declare Function SqsOpenTable Lib "DrmExt.dll" (ByVal SqsTablePtr As Integer, ByVal SqsDB As Integer, ByVal TableID As Short) As Boolean
    Public Declare Function SqsCloseTable Lib "DrmExt.dll" (ByVal SqsTable As Integer) As Boolean
    Public Declare Function SqsCreateRecord Lib "DrmExt.dll" (ByVal SqsRecordPtr As Integer, ByVal SqsTable As Integer) As Boolean
    Public Declare Function SqsSetField Lib "DrmExt.dll" (ByVal SqsRecord As Integer, ByVal Field As Short, ByRef Value As String) As Boolean
    Public Declare Function SqsInsertRecord Lib "DrmExt.dll" (ByVal SqsRecord As Integer) As Boolean

    ''' <summary>
    ''' These document calls take the input handle first and identify a document by a ByRef type
    ''' string plus an Integer number. SqsCopyDocument and SqsMoveDocument take the destination
    ''' before the source, and ssReverseDocument relies on that order.
    ''' </summary>
    Public Declare Function SqsGetDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByRef DocumentType As String, ByVal Docnum As Integer, ByVal ReverseValues As Boolean) As Boolean
    Public Declare Function SqsCopyDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByRef DestDoctype As String, ByVal DestDocnum As Integer, ByRef SourceDoctype As String, ByVal SourceDocnum As Integer, ByVal ReverseValues As Boolean) As Boolean
    Public Declare Function SqsMoveDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByRef DestDoctype As String, ByVal DestDocnum As Integer, ByRef SourceDoctype As String, ByVal SourceDocnum As Integer, ByVal ReverseValues As Boolean) As Boolean
    Public Declare Function SqsDeleteDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByRef DocumentType As String, ByVal Docnum As Integer) As Boolean
    ''' <summary>
    ''' Row indexes here and in the row-item calls are Short, so row numbers above 32767 cannot be
    ''' expressed.
    ''' </summary>
    Public Declare Function SqsDeleteRowOnDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short) As Boolean
    Public Declare Function SqsInsertRowOnDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short) As Boolean

    Public Declare Function SqsOpenInput Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    ''' <summary>
    ''' OptionString is used only by some options. ssSetOptions sends an empty string everywhere
    ''' except for a document currency code under SQSOP_SETCURRENCY.
    ''' </summary>
    Public Declare Function SqsSetOption Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal mOption As Short, ByVal OptionValue As Short, ByRef OptionString As String) As Boolean
    Public Declare Function SqsGetOption Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal mOption As Short) As Short
    Public Declare Function SqsSetItemDefault Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByRef ItemValue As String) As Boolean
    Public Declare Function SqsSetRowItemDefault Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short, ByRef ItemValue As String) As Boolean
    Public Declare Function SqsStartDocumentType Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByRef DocumentType As String) As Boolean
    Public Declare Function SqsStartDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Docnum As Integer) As Boolean
    Public Declare Function SqsGetDocumentNumber Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Integer
    Public Declare Function SqsGetPostedDocumentNumber Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Integer
    Public Declare Function SqsLastDocumentNumber Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Integer
    Public Declare Function SqsSetItem Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByRef ItemValue As String) As Boolean
    ''' <summary>
    ''' The ByRef variants of the item getters take a caller buffer and a MaxBufLen Short, while the
    ''' String and VBString variants return the value directly. The ss methods in this class set
    ''' items but never read them back.
    ''' </summary>
    Public Declare Function SqsGetItemByRef Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByRef Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsGetItemString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsGetItemVBString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsSetReverseItem Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByRef ItemValue As String) As Boolean
    Public Declare Function SqsGetReverseItemByRef Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByRef Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsGetReverseItemString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsGetReverseItemVBString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsGetDefaultItemByRef Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByRef Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsGetDefaultItemString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsGetDefaultItemVBString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsGetItemLength Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short) As Short
    Public Declare Function SqsSetRowItem Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short, ByRef ItemValue As String) As Boolean
    Public Declare Function SqsGetRowItemByRef Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short, ByRef Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsGetRowItemString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short) As String
    Public Declare Function SqsGetRowItemVBString Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short) As String
    Public Declare Function SqsGetRowItemLength Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short) As Short
    Public Declare Function SqsValidate Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal nOption As Short) As Boolean
    Public Declare Function SqsValidateRow Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal nOption As Short) As Boolean
    Public Declare Function SqsPost Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Boolean
    Public Declare Function SqsCloseInput Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Boolean

    ''' <summary>
    ''' The error functions take no handle argument, so they cannot be aimed at one particular
    ''' input, account or allocation handle. The warning functions, by contrast, take the input
    ''' handle.
    ''' </summary>
    Public Declare Sub SqsShowError Lib "DrmExt.dll" ()
    Public Declare Function SqsGetErrorText Lib "DrmExt.dll" () As String
    Public Declare Function SqsGetVBErrorText Lib "DrmExt.dll" () As String
    Public Declare Function SqsGetErrorTextByRef Lib "DrmExt.dll" (ByRef Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsGetErrorLength Lib "DrmExt.dll" () As Short
    Public Declare Function SqsGetErrorNumber Lib "DrmExt.dll" () As Short
    Public Declare Function SqsGetWarningCount Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Short
    Public Declare Function SqsGetWarning Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Warning As Short) As String
    Public Declare Function SqsGetVBWarning Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Warning As Short) As String
    Public Declare Function SqsGetWarningByRef Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Warning As Short, ByRef Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsGetWarningLength Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Warning As Short) As Short
    Public Declare Sub SqsResetWarnings Lib "DrmExt.dll" (ByVal SqsInput As Integer)

    ''' <summary>
    ''' The account calls share one handle from SqsOpenAccount. SqsGetAccount and SqsNewAccount both
    ''' identify the account by a ledger string plus an account string.
    ''' </summary>
    Public Declare Function SqsOpenAccount Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    Public Declare Function SqsCloseAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
    Public Declare Function SqsGetAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef Ledger As String, ByRef Account As String) As Boolean
    Public Declare Function SqsFindAccountByIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef Ledger As String, ByRef IndexValue As String, ByVal ShowList As Boolean) As Short
    Public Declare Function SqsGetNextAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Short
    Public Declare Function SqsNewAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef Ledger As String, ByRef Account As String) As Boolean
    Public Declare Function SqsGetAccountItemLength Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal ItemID As Short) As Short
    Public Declare Function SqsGetAccountItemByRef Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal ItemID As Short, ByRef Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsGetAccountItemString Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsGetAccountItemVBString Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal ItemID As Short) As String
    Public Declare Function SqsSetAccountItem Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal ItemID As Short, ByRef Value As String) As Boolean
    Public Declare Function SqsUpdateAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
    Public Declare Function SqsSetAccountOption Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal nOption As Short, ByVal OptionValue As Short, ByRef OptionString As String) As Boolean
    Public Declare Function SqsFindAccountTerms Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Short
    Public Declare Function SqsGetNextAccountTerms Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
    Public Declare Function SqsGetAccountTermsByIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal Index As Short) As Boolean
    Public Declare Function SqsUpdateAccountTerms Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
    Public Declare Function SqsNewAccountTerms Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
    Public Declare Function SqsFindAccountIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef IndexName As String) As Short
    Public Declare Function SqsGetNextAccountIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
    Public Declare Function SqsUpdateAccountIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
    Public Declare Function SqsNewAccountIndex Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef IndexName As String, ByRef IndexValue As String) As Boolean
    Public Declare Function SqsFindAccountsByLedger Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByRef lpLedger As String, ByRef lpFromAccount As String, ByRef lpToAccount As String) As Short

    ''' <summary>
    ''' The allocation calls share one handle from SqsAllocOpen. SqsAllocSelectDetails takes its
    ''' four filters as ByRef strings and returns a Short.
    ''' </summary>
    Public Declare Function SqsAllocOpen Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    Public Declare Function SqsAllocAddDetail Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByRef Doctype As String, ByVal Docnum As Integer, ByVal Refno As Integer) As Boolean
    Public Declare Function SqsAllocPost Lib "DrmExt.dll" (ByVal SqsAlloc As Integer) As Boolean
    Public Declare Function SqsAllocReset Lib "DrmExt.dll" (ByVal SqsAlloc As Integer) As Boolean
    Public Declare Function SqsAllocClose Lib "DrmExt.dll" (ByVal SqsAlloc As Integer) As Boolean
    Public Declare Function SqsAllocSelectDetails Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByRef Nominal As String, ByRef Account As String, ByRef WhereClause As String, ByRef OrderBy As String) As Short
    Public Declare Function SqsAllocGetRowItemByRef Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Row As Short, ByVal ItemID As Short, ByRef Buffer As String, ByVal MaxBufLen As Short) As Boolean
    Public Declare Function SqsAllocGetRowItemString Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Row As Short, ByVal ItemID As Short) As String
    Public Declare Function SqsAllocGetRowItemVBString Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Row As Short, ByVal ItemID As Short) As String
    Public Declare Function SqsAllocGetRowItemLength Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Row As Short, ByVal ItemID As Short) As Short
    Public Declare Function SqsAllocateRow Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Row As Short, ByVal Allocate As Boolean) As Boolean

    ''' <summary>
    ''' The currency-rate calls use their own handle. SqsConvertAVBValue takes the value and both
    ''' currency codes as strings, plus a flag asking for a rounded result.
    ''' </summary>
    Public Declare Function SqsCurrencyRatesOpen Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    Public Declare Function SqsCurrencyRatesClose Lib "DrmExt.dll" (ByVal SqsCurrencyRates As Integer) As Boolean
    Public Declare Function SqsConvertAVBValue Lib "DrmExt.dll" (ByVal SqsCurrencyRates As Integer, ByRef FromValue As String, ByRef FromCurrency As String, ByRef ToCurrency As String, ByRef ConvDate As String, ByVal RoundedValue As Boolean) As String

    ''' <summary>
    ''' The purchase-order calls mirror the input calls (start type, start document, set items,
    ''' validate, post) on a separate handle from SqsOpenPurchaseOrder.
    ''' </summary>
    Public Declare Function SqsOpenPurchaseOrder Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    Public Declare Function SqsClosePurchaseOrder Lib "DrmExt.dll" (ByVal SqsPOrder As Integer) As Boolean
    Public Declare Function SqsStartPODocType Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByRef DocumentType As String) As Boolean
    Public Declare Function SqsStartPODocument Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal Docnum As Integer) As Boolean
    Public Declare Function SqsSetPOItem Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal ItemID As Short, ByRef ItemValue As String) As Boolean
    Public Declare Function SqsSetPOOption Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal mOption As Short, ByVal OptionValue As Short, ByRef OptionString As String) As Boolean
    Public Declare Function SqsSetPORowItem Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal Row As Short, ByVal ItemID As Short, ByRef ItemValue As String) As Boolean
    Public Declare Function SqsPostPO Lib "DrmExt.dll" (ByVal SqsPOrder As Integer) As Boolean
    Public Declare Function SqsValidatePO Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal mOption As Short) As Boolean
    Public Declare Function SqsValidatePORow Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal Row As Short, ByVal mOption As Short) As Boolean

    ''' <summary>
    ''' SqsDocumentFromOrder works on the input handle, whereas SqsGetOrder uses the purchase-order
    ''' handle and SqsSetOrderStatus takes the database handle directly.
    ''' </summary>
    Public Declare Function SqsDocumentFromOrder Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByRef lpOrderType As String, ByVal dwOrderNumber As Integer) As Boolean
    Public Declare Function SqsGetOrder Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByRef lpOrderType As String, ByVal dwOrderNumber As Integer) As Boolean
    Public Declare Function SqsSetOrderStatus Lib "DrmExt.dll" (ByVal SqsDB As Integer, ByRef lpOrderType As String, ByVal dwOrderNumber As Integer, ByRef lpStatus As String, ByRef lpUser As String) As Boolean
#End Region

#Region " Class Functions "

#Region " Connection Functions "


    ''' <summary>
    ''' SqsInitDBProc runs on every connect, so calling ssConnect twice initialises the DLL twice.
    ''' The caller's strings reach SqsConnectDB through the wrapper's ByVal copies.
    ''' </summary>
    Public Function ssConnect(ByVal strServerName As String, _
                                  ByVal strDBName As String, _
                                  ByVal strUserName As String, _
                                  ByVal strUserPassword As String, _
                                  ByVal strUserCompany As String) As Integer
        '----------------------------------------------------------------------------
        'PURPOSE: Connect to Exchequer DLL
        '
        'RETURN:  Database handle (0 if the connection failed)
        '
        'NOTE:    Initialises Dream SQS DLL for use and connects to required database
        '----------------------------------------------------------------------------

        mintDBID = 0


        Try
            ' The Boolean from SqsInitDBProc is discarded, so the connect attempt goes ahead
            ' whether or not initialisation reported success.
            Call SqsInitDBProc()

            mintDBID = SqsConnectDB(strServerName, strDBName, strUserName, strUserPassword, strUserCompany)

        Catch ex As Exception

        End Try
        ' If either DLL call throws, mintDBID keeps the 0 set before the Try block, so a thrown
        ' exception and a refused login look the same to the caller.
        Return mintDBID

    End Function

    ''' <summary>
    ''' Only the database handle is closed here. Input, account and allocation handles opened from
    ''' it are not touched by this method and keep their values in the private fields.
    ''' </summary>
    Public Function ssDisConnect() As Boolean
        '----------------------------------------------------------------------------
        'PURPOSE: Disconnect from Exchequer DLL and close database connection
        '
        'RETURN:  TRUE/FALSE
        '----------------------------------------------------------------------------

        Dim blnReturnVal As Boolean = False

        Try
            ' mintDBID is cleared even when SqsDisconnectDB returns False, so a second call sends
            ' 0. The handle is kept only when the call throws, because the reset line is then
            ' skipped.
            blnReturnVal = SqsDisconnectDB(mintDBID)
            mintDBID = 0

        Catch ex As Exception

        End Try
        Return blnReturnVal

    End Function

    ''' <summary>
    ''' SqsOpenInput is given mintDBID, so this method needs a prior successful ssConnect; otherwise
    ''' it sends 0. The handle is returned and also stored for every option and document method.
    ''' </summary>
    Public Function ssStartInput() As Integer
        '----------------------------------------------------------------------------
        'PURPOSE: Go to input mode
        '
        'RETURN:  Input handle
        '
        'NOTES:   It is now possible to create new documents, add transactions and get
        '         document values.
        '
        '----------------------------------------------------------------------------

        mintInputID = 0
        Try
            mintInputID = SqsOpenInput(mintDBID)

        Catch ex As Exception

        End Try
        ' On an exception the stored handle stays 0, the value set just before the Try block.
        Return mintInputID

    End Function

    ''' <summary>
    ''' mintInputID is zeroed after the close, even when SqsCloseInput returns False. The stored
    ''' document type in mstrDocType is left as it was.
    ''' </summary>
    Public Function ssStopInput() As Boolean
        '----------------------------------------------------------------------------
        'PURPOSE: Stop inputting 
        '
        'RETURN:  TRUE/FALSE
        '----------------------------------------------------------------------------

        Dim blnReturnVal As Boolean = False

        Try
            blnReturnVal = SqsCloseInput(mintInputID)
            mintInputID = 0

        Catch ex As Exception

        End Try
        Return blnReturnVal

    End Function

    ''' <summary>
    ''' Options are sent one by one on the input handle, so this must follow ssStartInput. The first
    ''' SqsSetOption returning False stops the sequence: options already sent stay applied, later
    ''' ones are not sent. Exit Function returns the function's implicit result, which is never
    ''' assigned here, so every early exit yields False. Only running to the end sets True.
    ''' </summary>
    Public Function ssSetOptions(ByVal blnSuppressXrefs As Boolean, ByVal strCurrency As String) As Boolean
        '----------------------------------------------------------------------------
        'PURPOSE: Set the input options
        '
        'RETURN:  TRUE/FALSE
        '----------------------------------------------------------------------------

        Dim blnReturnVal As Boolean = False

        Try

            ' VB compares Nothing as equal to an empty string, so a Nothing currency takes this
            ' branch and sends SQSOP_NOCURRENCY. Any other text is sent as the option string under
            ' SQSOP_SETCURRENCY.
            If strCurrency = "" Then
                If SqsSetOption(mintInputID, SQSOP_DOCUMENTCURRENCY, SQSOP_NOCURRENCY, "") = False Then
                    Exit Function
                End If
            Else
                If SqsSetOption(mintInputID, SQSOP_DOCUMENTCURRENCY, SQSOP_SETCURRENCY, strCurrency) = False Then
                    Exit Function
                End If
            End If
            ' Currency, discount and date-format options follow the document currency. A False
            ' from any of them leaves the currency setting in place and skips everything after.
            If SqsSetOption(mintInputID, SQSOP_CURRENCIES, SQSOP_CURRENCIESENTERED, "") = False Then
                Exit Function
            End If
            If SqsSetOption(mintInputID, SQSOP_DISCOUNTS, SQSOP_SUPPRESSDISCOUNTS, "") = False Then
                Exit Function
            End If
            If SqsSetOption(mintInputID, SQSOP_DATE_FORMAT, SQSOP_DATE_INI, "") = False Then
                Exit Function
            End If
            ' The date-check option is sent twice in a row, first with the literal 11 and then
            ' with SQSOP_BEFORE_OLD_DAYS. Reordering these two calls changes which value is sent
            ' last.
            If SqsSetOption(mintInputID, SQSOP_DATES, 11, "") = False Then
                Exit Function
            End If
            If SqsSetOption(mintInputID, SQSOP_DATES, SQSOP_BEFORE_OLD_DAYS, "") = False Then
                Exit Function
            End If
            ' VALIDATE_INVOICE_ADDRESS is passed in the option-number position with value 0. The
            ' branch below likewise passes VALIDATE_PRODUCT as the option number.
            If SqsSetOption(mintInputID, VALIDATE_INVOICE_ADDRESS, 0, "") = False Then
                Exit Function
            End If
            ' The flag chooses the value sent with VALIDATE_PRODUCT: SQSOP_SUPPRESSXREF (1) when
            ' True, SQSOP_SHOWXREF (0) when False.
            If blnSuppressXrefs = True Then
                If SqsSetOption(mintInputID, VALIDATE_PRODUCT, SQSOP_SUPPRESSXREF, "") = False Then
                    Exit Function
                End If
            Else
                If SqsSetOption(mintInputID, VALIDATE_PRODUCT, SQSOP_SHOWXREF, "") = False Then
                    Exit Function
                End If
            End If
            'Suppress all Warnings
            If SqsSetOption(mintInputID, SQSOP_WARNINGS, SQSOP_SUPPRESSWARNINGS, "") = False Then
                Exit Function
            End If
            ' Lists are the last option sent. If this call fails, warnings have already been
            ' suppressed but the method still returns False.
            If SqsSetOption(mintInputID, SQSOP_LISTS, SQSOP_SUPPRESSLISTS, "") = False Then
                Exit Function
            End If

            blnReturnVal = True
        Catch ex As Exception

        End Try
        Return blnReturnVal

    End Function

#End Region

#Region " Document Functions "
    ''' <summary>
    ''' Loads an existing document into the input handle. SqsStartDocumentType must succeed for the
    ''' type before SqsGetDocument fetches the numbered document, and blnReverseValues is passed
    ''' through to it. An empty or Nothing document type or transaction type returns False before
    ''' any DLL call.
    ''' </summary>
    Public Function ssOpenDocument(ByVal strDocumentType As String, _
                                   ByVal strTranType As String, _
                                   ByVal intDocumentNumber As Integer, _
                                   ByVal blnReverseValues As Boolean) As Boolean
        Dim blnReturnVal As Boolean = False

        If strDocumentType = "" Then
            Return False
        ElseIf strTranType = "" Then
            Return False
        End If
        ' The type is recorded before either DLL call, so after a failed open ssPost still
        ' prefixes its reference with this type.
        mstrDocType = strDocumentType

        ' Exit Function inside this Try returns the implicit function result, which is False here,
        ' not blnReturnVal.
        Try

            'Open existing Document
            If SqsStartDocumentType(mintInputID, strDocumentType) = False Then Exit Function

            'Get Document
            If SqsGetDocument(mintInputID, strDocumentType, intDocumentNumber, blnReverseValues) = False Then Exit Function
            blnReturnVal = True
        Catch ex As Exception

        End Try
        Return blnReturnVal

    End Function


    ''' <summary>
    ''' Leaving dtDueDate out gives Date's default, DateTime.MinValue, which equals Nothing. The
    ''' write is then skipped and the method returns True without touching the document. It acts on
    ''' whatever document the input handle currently holds.
    ''' </summary>
    Public Function ssUpdateDocument(Optional ByVal dtDueDate As Date = Nothing) As Boolean
        Dim blnReturnVal As Boolean = False
 
        Try
            'Update DueDate
            If dtDueDate <> Nothing Then
                ' Only row 1 is written, so on a document with several lines just the first
                ' line gets the new due date.
                If SqsSetRowItem(mintInputID, 1, QC_DUEDATE, Format(dtDueDate, "dd.MM.yyyy")) = False Then
                    Exit Function
                End If
            End If
            blnReturnVal = True
        Catch ex As Exception

        End Try
        Return blnReturnVal
    End Function
    ''' <summary>
    ''' Starts a new document in a fixed order: type, number, document date, then the optional year
    ''' code and period. The first failing call stops the rest with a False result. The date test
    ''' compares with Nothing, which for a Date is DateTime.MinValue, so only that default value is
    ''' rejected.
    ''' </summary>
    Public Function ssStartDocument(ByVal strDocumentType As String, _
                                    ByVal strTranType As String, _
                                    ByVal dtDocumentDate As System.DateTime, _
                                    ByVal intDocumentNumber As Integer, _
                                    ByVal strYearCode As String, _
                                    ByVal strPeriod As String) As Boolean
        Dim blnReturnVal As Boolean = False

        If strDocumentType = "" Then
            Return False
        ElseIf dtDocumentDate = Nothing Then
            Return False
        End If
        ' Stored before any DLL call, so even a failed start changes the type ssPost will report.
        mstrDocType = strDocumentType

        Try

            ' A document number of 0 means "take the next number". It is read from the input
            ' handle after SqsStartDocumentType is called for strDocumentType in this call.
            If SqsStartDocumentType(mintInputID, strDocumentType) = False Then Exit Function
            ' intDocumentNumber is ByVal, so a number fetched here is not handed back to the
            ' caller. The number actually used comes back later through ssPost.
            If intDocumentNumber = 0 Then
                intDocumentNumber = SqsGetDocumentNumber(mintInputID)
            End If

            If SqsStartDocument(mintInputID, intDocumentNumber) = False Then Exit Function
            ' Dates are sent as text: two-digit day, two-digit month and four-digit year,
            ' separated by dots. The dots are literal in the .NET custom format string, so the
            ' result does not change with the thread culture.
            If SqsSetItem(mintInputID, QC_DOCDATE, Format(dtDocumentDate, "dd.MM.yyyy")) = False Then
                Exit Function
            End If

            ' Complete Multiple Context Fields
            If strYearCode <> "" Then
                If SqsSetItem(mintInputID, QC_YEARCODE, strYearCode) = False Then
                    Exit Function
                End If
            End If
            ' Year code and period are written only when non-empty; Nothing also counts as empty.
            ' Omitting them leaves those items as the DLL set them after SqsStartDocument.
            If strPeriod <> "" Then
                If SqsSetItem(mintInputID, QC_PERIOD, strPeriod) = False Then
                    Exit Function
                End If
            End If

            blnReturnVal = True
        Catch ex As Exception

        End Try
        Return blnReturnVal

    End Function

    ''' <summary>
    ''' Fills one row of the document on the input handle. Nominal, description and value are always
    ''' written, in that order. Every other item is written only when it is non-empty, non-zero or
    ''' not the default date. The first False stops the rest and leaves earlier items of the row
    ''' set. intRowNumber is narrowed implicitly to Short: values above 32767 throw
    ''' OverflowException, which is caught and returned as False.
    ''' </summary>
    Public Function ssAddLine(ByVal intRowNumber As Integer, _
                              ByVal strDescription As String, _
                              ByVal dblValue As Double, _
                              ByVal intDPs As Integer, _
                              ByVal dblDefaultFXrate As Double, _
                              ByVal strNominalCode As String, _
                              ByVal strAccount1Code As String, _
                              ByVal strAccount2Code As String, _
                              ByVal dblUserValue As Double, _
                              ByVal strUF1 As String, _
                              ByVal strUF2 As String, _
                              ByVal strUF3 As String, _
                              ByVal dtDueDate As System.DateTime, _
                              ByVal strTranType As String) As Boolean
        Dim blnReturnVal As Boolean = False

        Try


            If SqsSetRowItem(mintInputID, intRowNumber, QC_NOMINAL, strNominalCode) = False Then
                Exit Function
            End If
            If SqsSetRowItem(mintInputID, intRowNumber, QC_DESCRIPTION, strDescription) = False Then
                Exit Function
            End If
            ' Math.Round defaults to banker's rounding: with intDPs 2, 0.125 becomes 0.12 and
            ' 0.375 becomes 0.38. A negative intDPs or one above 15 throws
            ' ArgumentOutOfRangeException, which ends as False. Convert.ToString formats with the
            ' current culture, so the decimal separator sent follows the thread culture.
            If SqsSetRowItem(mintInputID, intRowNumber, QC_VALUE, System.Convert.ToString(Math.Round(dblValue, intDPs))) = False Then
                Exit Function
            End If

            ' Both account codes are optional and independent, so a row can carry a second account
            ' without a first. Empty and Nothing both skip the write.
            If strAccount1Code <> "" Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_ACCOUNT, strAccount1Code) = False Then
                    Exit Function
                End If
            End If
            If strAccount2Code <> "" Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_2NDACCOUNT, strAccount2Code) = False Then
                    Exit Function
                End If
            End If

            ' A zero user value is not written, so this call cannot set the item to 0. Non-zero
            ' values are always rounded to 2 places whatever intDPs says: 1.005 is a double just
            ' below 1.005, so it rounds to 1.0.
            If dblUserValue <> 0 Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_USERVALUE, System.Convert.ToString(Math.Round(dblUserValue, 2))) = False Then
                    Exit Function
                End If
            End If
            ' Each of the three user fields is sent only when non-empty, so a blank argument
            ' leaves any existing value on the row unchanged.
            If strUF1 <> "" Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_USERFIELD1, strUF1) = False Then
                    Exit Function
                End If
            End If
            If strUF2 <> "" Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_USERFIELD2, strUF2) = False Then
                    Exit Function
                End If
            End If
            If strUF3 <> "" Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_USERFIELD3, strUF3) = False Then
                    Exit Function
                End If
            End If
            ' DateTime.MinValue compares equal to Nothing, so passing it skips the due date. This
            ' matches the check in ssUpdateDocument, which writes the same item for row 1 only.
            If dtDueDate <> Nothing Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_DUEDATE, Format(dtDueDate, "dd.MM.yyyy")) = False Then
                    Exit Function
                End If
            End If
            ' The transaction type is written per row through QC_TRANTYPE only when supplied. The
            ' strTranType checked by ssOpenDocument and ssStartDocument plays no part here.
            If strTranType <> "" Then
                If SqsSetRowItem(mintInputID, intRowNumber, QC_TRANTYPE, strTranType) = False Then
                    Exit Function
                End If
            End If
            ' Write Foreign Values
            If dblDefaultFXrate > 0 Then
                ' With a positive rate, the same figure (value times rate, rounded to intDPs) goes
                ' to both QC_NOMCURRENCY and QC_ACCCURRENCY. For a value of 100 at rate 1.1725
                ' with 2 places, both receive 117.25. A rate of 0 or below writes neither item.
                If SqsSetRowItem(mintInputID, intRowNumber, QC_NOMCURRENCY, System.Convert.ToString(Math.Round(dblValue * dblDefaultFXrate, intDPs))) = False Then
                    Exit Function
                End If
                If SqsSetRowItem(mintInputID, intRowNumber, QC_ACCCURRENCY, System.Convert.ToString(Math.Round(dblValue * dblDefaultFXrate, intDPs))) = False Then
                    Exit Function
                End If
            End If

            blnReturnVal = True
        Catch ex As Exception

        End Try
        Return blnReturnVal

    End Function
    
    ''' <summary>
    ''' Runs SqsValidate with VALIDATE_ALL on the input handle. Both branches do the same, so the
    ''' result depends only on SqsGetErrorNumber afterwards: non-zero returns the DLL's error text,
    ''' zero returns an empty string even when SqsValidate returned False. An exception also ends
    ''' with an empty string.
    ''' </summary>
    Public Function ssValidate() As String
        Dim strReturnVal As String = ""
        '----------------------------------------------------------------------------
        'PURPOSE: Validate Document
        '
        'RETURN:  Error text, empty if there is no error
        '----------------------------------------------------------------------------
        Try
            If SqsValidate(mintInputID, VALIDATE_ALL) = True Then
                If SqsGetErrorNumber <> 0 Then
                    Return SqsGetVBErrorText
                End If
            Else
                If SqsGetErrorNumber <> 0 Then
                    Return SqsGetVBErrorText
                End If
            End If


        Catch ex As Exception

        End Try
        Return strReturnVal
    End Function


    ''' <summary>
    ''' On success, the reference is the stored document type, a dot and the number from
    ''' SqsGetPostedDocumentNumber: a type of INV posted as 42 gives INV.42. A False from SqsPost
    ''' and an exception both leave the empty string, so callers treat an empty result as failure
    ''' and read ssGetVBErrorText.
    ''' </summary>
    Public Function ssPost() As String
        Dim strReturnVal As String = ""
        '----------------------------------------------------------------------------
        'PURPOSE: Post Document
        '
        'RETURN:  Document type and posted number, empty if the post failed
        '----------------------------------------------------------------------------
        Try
            If SqsPost(mintInputID) Then
                Return mstrDocType & "." & System.Convert.ToString(SqsGetPostedDocumentNumber(mintInputID))
            End If

        Catch ex As Exception

        End Try
        Return strReturnVal
    End Function

    ''' <summary>
    ''' Type and number go straight to SqsDeleteDocument on the input handle. Unlike ssOpenDocument,
    ''' nothing is checked for emptiness first and mstrDocType is left unchanged.
    ''' </summary>
    Public Function ssDeleteDocument(ByVal strDoctype As String, ByVal intDocNum As Integer) As Boolean
        Dim blnReturnVal As Boolean = False

        Try
            If SqsDeleteDocument(mintInputID, strDoctype, intDocNum) = True Then
                blnReturnVal = True
            End If
        Catch ex As Exception

        End Try
        Return blnReturnVal

    End Function

    ''' <summary>
    ''' Copies the source document into strNewDocType under the same number intDocNum, with
    ''' ReverseValues True. The returned reference uses strNewDocType and the number from
    ''' SqsGetPostedDocumentNumber, not intDocNum. mstrDocType is not updated, so a later ssPost
    ''' still reports the previously started type.
    ''' </summary>
    Public Function ssReverseDocument(ByVal strDoctype As String, ByVal intDocNum As Integer, ByVal strNewDocType As String) As String
        Dim strReturnVal As String = ""

        Try
            If SqsCopyDocument(mintInputID, strNewDocType, intDocNum, strDoctype, intDocNum, True) = True Then
                Return strNewDocType & "." & System.Convert.ToString(SqsGetPostedDocumentNumber(mintInputID))
            End If
        Catch ex As Exception

        End Try
        Return strReturnVal

    End Function

#End Region

#Region " Account Functions "

    ''' <summary>
    ''' SqsOpenAccount is given mintDBID, so a successful ssConnect must come first. The handle
    ''' stays 0 if the open fails or throws, and every later account method then passes 0.
    ''' </summary>
    Public Function ssOpenAccount() As Integer
        '------------------------------------------------------------------------------
        'PURPOSE:   Create instance of ACCOUNT_INFO Class
        '
        ' RETURN:   - mAccountID
        '------------------------------------------------------------------------------

        mintAccountID = 0
        Try
            mintAccountID = SqsOpenAccount(mintDBID)

        Catch ex As Exception

        End Try
        Return mintAccountID

    End Function

    ''' <summary>
    ''' Looks up an existing account by ledger and code on the account handle. The strings reach the
    ''' DLL as ByRef copies of the ByVal parameters, so nothing it writes back reaches the caller.
    ''' </summary>
    Public Function ssGetAccount(ByVal strLedger As String, ByVal strAccount As String) As Boolean
        '------------------------------------------------------------------------------
        'PURPOSE:   GetAccount
        '
        ' RETURN:   - TRUE/FALSE
        '------------------------------------------------------------------------------

        Dim blnReturnVal As Boolean = False

        Try
            blnReturnVal = SqsGetAccount(mintAccountID, strLedger, strAccount)


        Catch ex As Exception

        End Try
        Return blnReturnVal

    End Function

    ''' <summary>
    ''' Same handle and argument form as ssGetAccount, but goes through SqsNewAccount for an account
    ''' being created. The item setters that follow act on the same mintAccountID.
    ''' </summary>
    Public Function ssNewAccount(ByVal strLedger As String, ByVal strAccount As String) As Boolean
        '------------------------------------------------------------------------------
        'PURPOSE:   NewAccount
        '
        ' RETURN:   - TRUE/FALSE
        '------------------------------------------------------------------------------

        Dim blnReturnVal As Boolean = False

        Try
            blnReturnVal = SqsNewAccount(mintAccountID, strLedger, strAccount)

        Catch ex As Exception

        End Try
        Return blnReturnVal

    End Function


    ''' <summary>
    ''' The title is always written, even when empty. Each optional item is written only when it
    ''' differs from its skip value, and the first False stops the rest. shtAccess is skipped at its
    ''' default 3, so 3 can never be sent through this method; 1 is sent as the text 1.
    ''' strDetailStatus and strExternalAlloc default to O and N, so they are written unless the
    ''' caller blanks them.
    ''' </summary>
    Public Function ssSetAccountBasicItems(ByVal strTitle As String, _
                                           Optional ByVal strInputAllowed As String = "", _
                                           Optional ByVal strCurrency As String = "", _
                                           Optional ByVal shtAccess As Short = 3, _
                                           Optional ByVal strDetailStatus As String = "O", _
                                           Optional ByVal strExternalAlloc As String = "N") As Boolean
        Dim blnReturnVal As Boolean = False


        Try

            If SqsSetAccountItem(mintAccountID, QC_TITLE, strTitle) = False Then
                Exit Function
            End If

            'Only pass values if they have been entered
            If strInputAllowed <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_INPUTALLOWED, strInputAllowed) = False Then
                    Exit Function
                End If
            End If
            If strCurrency <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_CURRENCY, strCurrency) = False Then
                    Exit Function
                End If
            End If
            If shtAccess <> 3 Then
                If SqsSetAccountItem(mintAccountID, QC_ACCESS, shtAccess.ToString) = False Then
                    Exit Function
                End If
            End If
            If strDetailStatus <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_DETAILSTATUS, strDetailStatus) = False Then
                    Exit Function
                End If
            End If
            If strExternalAlloc <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_EXTERNALALLOC, strExternalAlloc) = False Then
                    Exit Function
                End If
            End If

            blnReturnVal = True

        Catch ex As Exception

        End Try
        Return blnReturnVal

    End Function

    ''' <summary>
    ''' Address name, first address line and post town are always written, with the town upper-cased
    ''' by UCase first (abc is sent as ABC). strAddressFormat and strTaxCtryCode default to GB and
    ''' so are written unless blanked. The remaining items follow in a fixed order, each only when
    ''' non-empty, and the first False stops the rest.
    ''' </summary>
    Public Function ssSetAccountAddressItems(ByVal strAddressName As String, _
                                              ByVal strADDRESS1 As String, _
                                              ByVal strPostTown As String, _
                                              Optional ByVal strAddressFormat As String = "GB", _
                                              Optional ByVal strPrename As String = "", _
                                              Optional ByVal strAddress2 As String = "", _
                                              Optional ByVal strAddress3 As String = "", _
                                              Optional ByVal strCounty As String = "", _
                                              Optional ByVal strCountry As String = "", _
                                              Optional ByVal strPostCode1 As String = "", _
                                              Optional ByVal strPostCode2 As String = "", _
                                              Optional ByVal strContact As String = "", _
                                              Optional ByVal strSalutation As String = "", _
                                              Optional ByVal strTaxCtryCode As String = "GB", _
                                              Optional ByVal strTaxNumber As String = "", _
                                              Optional ByVal strPhone As String = "", _
                                              Optional ByVal strEmail As String = "", _
                                              Optional ByVal strFax As String = "") As Boolean
        Dim blnReturnVal As Boolean = False

        Try

            If SqsSetAccountItem(mintAccountID, QC_ADDRESSNAME, strAddressName) = False Then
                Exit Function
            End If
            If SqsSetAccountItem(mintAccountID, QC_ADDRESS1, strADDRESS1) = False Then
                Exit Function
            End If
            If SqsSetAccountItem(mintAccountID, QC_POSTTOWN, UCase(strPostTown)) = False Then
                Exit Function
            End If

            'Only pass values if they have been entered
            If strAddressFormat <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_ADDRESSFORMAT, strAddressFormat) = False Then
                    Exit Function
                End If
            End If
            If strPrename <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_PRENAME, strPrename) = False Then
                    Exit Function
                End If
            End If
            If strAddress2 <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_ADDRESS2, strAddress2) = False Then
                    Exit Function
                End If
            End If
            If strAddress3 <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_ADDRESS3, strAddress3) = False Then
                    Exit Function
                End If
            End If
            If strCounty <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_COUNTY, strCounty) = False Then
                    Exit Function
                End If
            End If
            If strCountry <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_COUNTRY, strCountry) = False Then
                    Exit Function
                End If
            End If
            If strPostCode1 <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_POSTCODE1, strPostCode1) = False Then
                    Exit Function
                End If
            End If
            If strPostCode2 <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_POSTCODE2, strPostCode2) = False Then
                    Exit Function
                End If
            End If
            If strContact <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_CONTACT, strContact) = False Then
                    Exit Function
                End If
            End If
            If strSalutation <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_SALUTATION, strSalutation) = False Then
                    Exit Function
                End If
            End If
            If strTaxCtryCode <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_TAXCTRYCODE, strTaxCtryCode) = False Then
                    Exit Function
                End If
            End If
            If strTaxNumber <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_TAXNUMBER, strTaxNumber) = False Then
                    Exit Function
                End If
            End If
            If strPhone <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_TELEPHONE, strPhone) = False Then
                    Exit Function
                End If
            End If
            If strFax <> "" Then
                If SqsSetAccountItem(mintAccountID, QC_FAXNO, strFax) = False Then
                    Exit Function
                End If
            End If

            blnReturnVal = True

        Catch ex As Exception

        End Try
        Return blnReturnVal

    End Function

    ''' <summary>
    ''' Commits through SqsUpdateAccount on the current account handle. A False from the DLL and an
    ''' exception both give False, so the two cases cannot be told apart here.
    ''' </summary>
    Public Function ssUpdateAccount() As Boolean
        '------------------------------------------------------------------------------
        'PURPOSE:   Update Account
        '
        ' RETURN:   - TRUE/FALSE
        '------------------------------------------------------------------------------

        Dim blnReturnVal As Boolean = False

        Try
            blnReturnVal = SqsUpdateAccount(mintAccountID)


        Catch ex As Exception

        End Try
        Return blnReturnVal

    End Function

    ''' <summary>
    ''' Closes the account handle. mintAccountID still holds its value afterwards, so only a new
    ''' ssOpenAccount replaces it.
    ''' </summary>
    Public Function ssCloseAccount() As Boolean
        '------------------------------------------------------------------------------
        'PURPOSE:   Close Account
        '
        ' RETURN:   - TRUE/FALSE
        '------------------------------------------------------------------------------

        Dim blnReturnVal As Boolean = False

        Try
            blnReturnVal = SqsCloseAccount(mintAccountID)

        Catch ex As Exception

        End Try
        Return blnReturnVal

    End Function

#End Region

#Region " Allocation Functions "
    ''' <summary>
    ''' Opens an allocation handle from mintDBID, which needs a prior ssConnect. The allocation
    ''' methods after this one have no Try block, so their exceptions reach the caller instead of
    ''' becoming False.
    ''' </summary>
    Public Function ssStartAlloc() As Integer

        mintAllocID = 0
        Try

            mintAllocID = SqsAllocOpen(mintDBID)
        Catch ex As Exception

        End Try
        Return mintAllocID
    End Function
    ''' <summary>
    ''' The three Object arguments are converted implicitly to String for the ByRef parameters, and
    ''' the order-by argument is always an empty string. The -1 start value is always replaced by
    ''' the DLL's Short result, so -1 is not a sign of failure here.
    ''' </summary>
    Public Function ssAllocSelectDetails(ByVal strNom As Object, _
                                         ByVal strAcc As Object, _
                                         ByVal strCriteria As Object) As Short
        Dim intReturn As Short = -1


        intReturn = SqsAllocSelectDetails(mintAllocID, strNom, strAcc, strCriteria, "")

        Return intReturn

    End Function

    ''' <summary>
    ''' Allocate is always True, so this method can only mark a row for allocation, never unmark it.
    ''' The Short row index goes to the DLL unchanged.
    ''' </summary>
    Public Function ssAllocateRow(ByVal srtRowNo As Short) As Boolean

        Dim blnReturnVal As Boolean = False


        blnReturnVal = SqsAllocateRow(mintAllocID, srtRowNo, True)

        Return blnReturnVal

    End Function

    ''' <summary>
    ''' Posts whatever rows were marked through ssAllocateRow on the current allocation handle,
    ''' returning the DLL's Boolean as is.
    ''' </summary>
    Public Function ssAllocPost() As Boolean
        Dim blnReturnVal As Boolean = False

        blnReturnVal = SqsAllocPost(mintAllocID)

        Return blnReturnVal
    End Function
    ''' <summary>
    ''' Closes the allocation handle but leaves mintAllocID holding the old value until the next
    ''' ssStartAlloc.
    ''' </summary>
    Public Function ssCloseAlloc() As Boolean
        Dim blnReturnVal As Boolean = False

        blnReturnVal = SqsAllocClose(mintAllocID)

        Return blnReturnVal

    End Function
#End Region

#Region " Document Error Reporting "

    ''' <summary>
    ''' Reads the error number first and fetches text only when it is non-zero, so a zero number
    ''' gives an empty string. With no handle argument, it serves input, account and allocation
    ''' failures alike. It has no Try block, so an exception from the DLL reaches the caller.
    ''' </summary>
    Public Function ssGetVBErrorText() As String
        Dim strReturnVal As String = ""

        If SqsGetErrorNumber <> 0 Then
            strReturnVal = SqsGetVBErrorText()
        End If

        Return strReturnVal

    End Function
#End Region

#End Region

End Class
