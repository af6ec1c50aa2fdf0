' Wraps seven version-specific classes behind one set of calls, and DreamVersion (300 to 306)
' picks which private wrapper field each public method uses. Most methods pass their arguments to
' the ss-prefixed member of that wrapper and return its result unchanged. ConnectExternal must run
' first, because it is the only place a wrapper is created, using the five connection properties;
' every later dispatch expects the wrapper for the current DreamVersion to exist already. Entity
' and order calls reach only versions 304 to 306, and earlier versions get False, 0 or an empty
' string. CountItemsToAllocate and CheckAllocationByQueryBalance skip the wrappers and run their
' SQL directly through SqlClient.
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' Opens no database link of its own except inside the two query helpers. Its state is the
''' connection settings, the identifiers the wrappers last returned, and whichever wrapper
''' ConnectExternal created. No method checks for Nothing before using a wrapper, so the order of
''' calls is the caller's responsibility.
''' </summary>
Public Class clsDreamExternalConnection
    ' Variables
    Private mstrDreamUserName As String
    Private mstrDreamPassword As String
    Private mstrDreamDatabaseName As String
    Private mstrDreamServerName As String
    Private mstrDreamCompany As String

    ''' <summary>
    ''' Chooses the wrapper for every dispatch. The values 300 to 306 are handled; any other value
    ''' takes each method's Case Else path, which returns -1, False, an empty string or a fixed
    ''' message depending on the return type.
    ''' </summary>
    Private mintDreamVersion As Integer

    ''' <summary>
    ''' Identifiers returned by the wrappers for the connection, the input, the account, the
    ''' allocation and the order. The method that obtains each one overwrites it and also returns it
    ''' to the caller.
    ''' </summary>
    Private mintDBID As Integer
    Private mintInputID As Integer
    Private mintAccountID As Integer
    Private mintAllocID As Integer
    Private mintOrderID As Integer
    ''' <summary>
    ''' Order number copied from the wrapper straight after PostOrder, and read through
    ''' NewOrderNumber. It stays Nothing until PostOrder runs under version 304, 305 or 306.
    ''' </summary>
    Private mstrNewOrderNumber As String

    ''' <summary>
    ''' One field per handled version. ConnectExternal assigns only the field that matches
    ''' DreamVersion at that moment, and the others stay Nothing. Calling any other method under a
    ''' version that was never connected dereferences Nothing and throws a NullReferenceException.
    ''' </summary>
    Private mclsDrm30 As clsDream30
    Private mclsDRM31 As clsDream31
    Private mclsDRM32 As clsDream32
    Private mclsDRM33 As clsDream33
    Private mclsDRM34 As clsDream34
    Private mclsDRM35 As clsDream35
    Private mclsDRM36 As clsDream36


    '==========================================================================================
    '= Procedures
    '==========================================================================================

    Public Function ConnectExternal() As Integer
        ' Creates a new wrapper for the current version, replacing any earlier one in that field,
        ' and connects it with the stored settings. ssConnect's result is kept in mintDBID and
        ' returned. For example, with DreamVersion 303 only mclsDRM33 is built and the other six
        ' fields are left alone.
        Dim lngFunctionReturnValue As Integer = 0

        Select Case DreamVersion
            Case 300
                mclsDrm30 = New clsDream30
                mintDBID = mclsDrm30.ssConnect(mstrDreamServerName, mstrDreamDatabaseName, mstrDreamUserName, mstrDreamPassword, mstrDreamCompany)
                lngFunctionReturnValue = mintDBID
            Case 301
                mclsDRM31 = New clsDream31
                mintDBID = mclsDRM31.ssConnect(mstrDreamServerName, mstrDreamDatabaseName, mstrDreamUserName, mstrDreamPassword, mstrDreamCompany)
                lngFunctionReturnValue = mintDBID
            Case 302
                mclsDRM32 = New clsDream32
                mintDBID = mclsDRM32.ssConnect(mstrDreamServerName, mstrDreamDatabaseName, mstrDreamUserName, mstrDreamPassword, mstrDreamCompany)
                lngFunctionReturnValue = mintDBID
            Case 303
                mclsDRM33 = New clsDream33
                mintDBID = mclsDRM33.ssConnect(mstrDreamServerName, mstrDreamDatabaseName, mstrDreamUserName, mstrDreamPassword, mstrDreamCompany)
                lngFunctionReturnValue = mintDBID
            Case 304
                mclsDRM34 = New clsDream34
                mintDBID = mclsDRM34.ssConnect(mstrDreamServerName, mstrDreamDatabaseName, mstrDreamUserName, mstrDreamPassword, mstrDreamCompany)
                lngFunctionReturnValue = mintDBID
            Case 305
                mclsDRM35 = New clsDream35
                mintDBID = mclsDRM35.ssConnect(mstrDreamServerName, mstrDreamDatabaseName, mstrDreamUserName, mstrDreamPassword, mstrDreamCompany)
                lngFunctionReturnValue = mintDBID
            Case 306
                mclsDRM36 = New clsDream36
                mintDBID = mclsDRM36.ssConnect(mstrDreamServerName, mstrDreamDatabaseName, mstrDreamUserName, mstrDreamPassword, mstrDreamCompany)
                lngFunctionReturnValue = mintDBID
            ' An unhandled version returns -1 at once, before any wrapper is created, so every
            ' later call for that version also falls to its Case Else.
            Case Else
                Return -1
        End Select

        Return lngFunctionReturnValue
    End Function


    ''' <summary>
    ''' Returns the wrapper's disconnect result, or the initial False for an unhandled version. The
    ''' wrapper object stays in its field after disconnecting, and a later ConnectExternal replaces
    ''' it.
    ''' </summary>
    Public Function DisconnectExternal() As Boolean
        Dim blnFunctionReturnValue As Boolean = False

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = mclsDrm30.ssDisConnect
            Case 301
                blnFunctionReturnValue = mclsDRM31.ssDisConnect
            Case 302
                blnFunctionReturnValue = mclsDRM32.ssDisConnect
            Case 303
                blnFunctionReturnValue = mclsDRM33.ssDisConnect
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssDisConnect
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssDisConnect
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssDisConnect
            Case Else
        End Select

        Return blnFunctionReturnValue

    End Function


    ''' <summary>
    ''' Stores the wrapper's input identifier in mintInputID and returns it, or returns -1 for an
    ''' unhandled version. The same -1 marker is used by ConnectExternal, OpenAccount and
    ''' StartAllocation.
    ''' </summary>
    Public Function StartInput() As Integer
        Dim lngFunctionReturnValue As Integer = 0

        Select Case DreamVersion
            Case 300
                mintInputID = mclsDrm30.ssStartInput()
                lngFunctionReturnValue = mintInputID
            Case 301
                mintInputID = mclsDRM31.ssStartInput()
                lngFunctionReturnValue = mintInputID
            Case 302
                mintInputID = mclsDRM32.ssStartInput()
                lngFunctionReturnValue = mintInputID
            Case 303
                mintInputID = mclsDRM33.ssStartInput()
                lngFunctionReturnValue = mintInputID
            Case 304
                mintInputID = mclsDRM34.ssStartInput()
                lngFunctionReturnValue = mintInputID
            Case 305
                mintInputID = mclsDRM35.ssStartInput()
                lngFunctionReturnValue = mintInputID
            Case 306
                mintInputID = mclsDRM36.ssStartInput()
                lngFunctionReturnValue = mintInputID
            Case Else
                Return -1
        End Select

        Return lngFunctionReturnValue
    End Function


    ''' <summary>
    ''' Overwrites mintInputID with the wrapper's stop result converted by CInt, and returns True
    ''' for every handled version whatever that result is; only an unhandled version gives False. If
    ''' the wrapper hands back a Boolean, CInt turns True into -1 and False into 0. A result CInt
    ''' cannot convert throws to the caller.
    ''' </summary>
    Public Function StopInput() As Boolean
        Dim blnFunctionReturnValue As Boolean = False

        Select Case DreamVersion
            Case 300
                mintInputID = CInt(mclsDrm30.ssStopInput)
                blnFunctionReturnValue = True
            Case 301
                mintInputID = CInt(mclsDRM31.ssStopInput)
                blnFunctionReturnValue = True
            Case 302
                mintInputID = CInt(mclsDRM32.ssStopInput)
                blnFunctionReturnValue = True
            Case 303
                mintInputID = CInt(mclsDRM33.ssStopInput)
                blnFunctionReturnValue = True
            Case 304
                mintInputID = CInt(mclsDRM34.ssStopInput)
                blnFunctionReturnValue = True
            Case 305
                mintInputID = CInt(mclsDRM35.ssStopInput)
                blnFunctionReturnValue = True
            Case 306
                mintInputID = CInt(mclsDRM36.ssStopInput)
                blnFunctionReturnValue = True
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' The arguments sent differ by version. Versions 300 to 303 receive the cross-reference flag
    ''' and the currency. Versions 304 and 305 receive those two plus a fixed False. Version 306
    ''' receives the posting-options object and the currency, and blnSuppXrefs is not used.
    ''' </summary>
    Public Function SetOptions(ByVal blnSuppXrefs As Boolean, Optional ByVal strCurr As String = "", Optional ByVal cPO As clsPostingOptions = Nothing) As Boolean
        Dim blnFunctionReturnValue As Boolean = False

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = mclsDrm30.ssSetOptions(blnSuppXrefs, strCurr)
            Case 301
                blnFunctionReturnValue = mclsDRM31.ssSetOptions(blnSuppXrefs, strCurr)
            Case 302
                blnFunctionReturnValue = mclsDRM32.ssSetOptions(blnSuppXrefs, strCurr)
            Case 303
                blnFunctionReturnValue = mclsDRM33.ssSetOptions(blnSuppXrefs, strCurr)
            Case 304
                ' The third argument is a literal False, so callers of this method cannot choose
                ' it for 304 or 305.
                blnFunctionReturnValue = mclsDRM34.ssSetOptions(blnSuppXrefs, strCurr, False)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssSetOptions(blnSuppXrefs, strCurr, False)
            Case 306
                ' cPO defaults to Nothing and is passed on as Nothing if the caller leaves it out,
                ' so a caller targeting 306 has to supply it.
                blnFunctionReturnValue = mclsDRM36.ssSetOptions(cPO, strCurr)
            Case Else
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Sends the document type, transaction, document number and reverse flag unchanged to every
    ''' version. An unhandled version returns False without calling a wrapper.
    ''' </summary>
    Public Function OpenDocument(ByVal strDocType As String, ByVal strTran As String, ByVal intDocNum As Integer, ByVal blnReverseValues As Boolean) As Boolean
        Dim blnFunctionReturnValue As Boolean = False

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = mclsDrm30.ssOpenDocument(strDocType, strTran, intDocNum, blnReverseValues)
            Case 301
                blnFunctionReturnValue = mclsDRM31.ssOpenDocument(strDocType, strTran, intDocNum, blnReverseValues)
            Case 302
                blnFunctionReturnValue = mclsDRM32.ssOpenDocument(strDocType, strTran, intDocNum, blnReverseValues)
            Case 303
                blnFunctionReturnValue = mclsDRM33.ssOpenDocument(strDocType, strTran, intDocNum, blnReverseValues)
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssOpenDocument(strDocType, strTran, intDocNum, blnReverseValues)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssOpenDocument(strDocType, strTran, intDocNum, blnReverseValues)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssOpenDocument(strDocType, strTran, intDocNum, blnReverseValues)
            Case Else
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' The default due date is midnight on the default Date value, which equals an unset Date. It
    ''' is passed on as it is, so the wrapper receives that value whenever the caller leaves the
    ''' argument out.
    ''' </summary>
    Public Function UpdateDocument(Optional ByVal dtDueDate As Date = #12:00:00 AM#) As Boolean
        Dim blnFunctionReturnValue As Boolean = False

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = mclsDrm30.ssUpdateDocument(dtDueDate)
            Case 301
                blnFunctionReturnValue = mclsDRM31.ssUpdateDocument(dtDueDate)
            Case 302
                blnFunctionReturnValue = mclsDRM32.ssUpdateDocument(dtDueDate)
            Case 303
                blnFunctionReturnValue = mclsDRM33.ssUpdateDocument(dtDueDate)
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssUpdateDocument(dtDueDate)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssUpdateDocument(dtDueDate)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssUpdateDocument(dtDueDate)

            Case Else
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Every version receives the same six arguments in the same order. The optional number, year
    ''' and period default to 0 and empty strings, and are passed on as those values, not left out.
    ''' </summary>
    Public Function StartDocument(ByVal strDocType As String, ByVal strTran As String, ByVal dtDocDate As Date, Optional ByVal intDocNum As Integer = 0, Optional ByVal strYear As String = "", Optional ByVal strPer As String = "") As Boolean
        Dim blnFunctionReturnValue As Boolean = False

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = mclsDrm30.ssStartDocument(strDocType, strTran, dtDocDate, intDocNum, strYear, strPer)
            Case 301
                blnFunctionReturnValue = mclsDRM31.ssStartDocument(strDocType, strTran, dtDocDate, intDocNum, strYear, strPer)
            Case 302
                blnFunctionReturnValue = mclsDRM32.ssStartDocument(strDocType, strTran, dtDocDate, intDocNum, strYear, strPer)
            Case 303
                blnFunctionReturnValue = mclsDRM33.ssStartDocument(strDocType, strTran, dtDocDate, intDocNum, strYear, strPer)
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssStartDocument(strDocType, strTran, dtDocDate, intDocNum, strYear, strPer)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssStartDocument(strDocType, strTran, dtDocDate, intDocNum, strYear, strPer)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssStartDocument(strDocType, strTran, dtDocDate, intDocNum, strYear, strPer)
            Case Else
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Passes all fourteen arguments, in declaration order, to every version's ssAddLine. Nothing
    ''' is rounded, converted or checked here, so intRoundToDPs and dblDefaultFXrate reach the
    ''' wrapper exactly as the caller gave them.
    ''' </summary>
    Public Function AddLine(ByVal intRowNum As Integer,
                             ByVal strLineDesc As String,
                             ByVal dblLineValue As Double,
                             ByVal intRoundToDPs As Integer,
                             ByVal dblDefaultFXrate As Double,
                             ByVal strNominal As String,
                             Optional ByVal strAccount1 As String = "",
                             Optional ByVal strAccount2 As String = "",
                             Optional ByVal dblLineUserVal As Double = 0,
                             Optional ByVal strUserField1 As String = "",
                             Optional ByVal strUserField2 As String = "",
                             Optional ByVal strUserField3 As String = "",
                             Optional ByVal dtDueDate As Date = #12:00:00 AM#,
                             Optional ByVal strTrantype As String = "") As Boolean
        Dim blnFunctionReturnValue As Boolean = False

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = mclsDrm30.ssAddLine(intRowNum, strLineDesc, dblLineValue, intRoundToDPs, dblDefaultFXrate, strNominal, strAccount1, strAccount2, dblLineUserVal, strUserField1, strUserField2, strUserField3, dtDueDate, strTrantype)
            Case 301
                blnFunctionReturnValue = mclsDRM31.ssAddLine(intRowNum, strLineDesc, dblLineValue, intRoundToDPs, dblDefaultFXrate, strNominal, strAccount1, strAccount2, dblLineUserVal, strUserField1, strUserField2, strUserField3, dtDueDate, strTrantype)
            Case 302
                blnFunctionReturnValue = mclsDRM32.ssAddLine(intRowNum, strLineDesc, dblLineValue, intRoundToDPs, dblDefaultFXrate, strNominal, strAccount1, strAccount2, dblLineUserVal, strUserField1, strUserField2, strUserField3, dtDueDate, strTrantype)
            Case 303
                blnFunctionReturnValue = mclsDRM33.ssAddLine(intRowNum, strLineDesc, dblLineValue, intRoundToDPs, dblDefaultFXrate, strNominal, strAccount1, strAccount2, dblLineUserVal, strUserField1, strUserField2, strUserField3, dtDueDate, strTrantype)
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssAddLine(intRowNum, strLineDesc, dblLineValue, intRoundToDPs, dblDefaultFXrate, strNominal, strAccount1, strAccount2, dblLineUserVal, strUserField1, strUserField2, strUserField3, dtDueDate, strTrantype)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssAddLine(intRowNum, strLineDesc, dblLineValue, intRoundToDPs, dblDefaultFXrate, strNominal, strAccount1, strAccount2, dblLineUserVal, strUserField1, strUserField2, strUserField3, dtDueDate, strTrantype)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssAddLine(intRowNum, strLineDesc, dblLineValue, intRoundToDPs, dblDefaultFXrate, strNominal, strAccount1, strAccount2, dblLineUserVal, strUserField1, strUserField2, strUserField3, dtDueDate, strTrantype)
            Case Else
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Returns the wrapper's validation text unchanged. An unhandled version returns the empty
    ''' initial string without calling any wrapper, so an empty result alone does not show that a
    ''' wrapper ran.
    ''' </summary>
    Public Function Validate() As String
        Dim strFunctionReturnValue As String = ""

        Select Case DreamVersion
            Case 300
                strFunctionReturnValue = mclsDrm30.ssValidate
            Case 301
                strFunctionReturnValue = mclsDRM31.ssValidate
            Case 302
                strFunctionReturnValue = mclsDRM32.ssValidate
            Case 303
                strFunctionReturnValue = mclsDRM33.ssValidate
            Case 304
                strFunctionReturnValue = mclsDRM34.ssValidate
            Case 305
                strFunctionReturnValue = mclsDRM35.ssValidate
            Case 306
                strFunctionReturnValue = mclsDRM36.ssValidate
            Case Else
        End Select

        Return strFunctionReturnValue

    End Function


    ''' <summary>
    ''' Returns the wrapper's posting text unchanged. For an unhandled version no post is attempted
    ''' and the empty initial string is returned.
    ''' </summary>
    Public Function Post() As String
        Dim strFunctionReturnValue As String = ""

        Select Case DreamVersion
            Case 300
                strFunctionReturnValue = mclsDrm30.ssPost
            Case 301
                strFunctionReturnValue = mclsDRM31.ssPost
            Case 302
                strFunctionReturnValue = mclsDRM32.ssPost
            Case 303
                strFunctionReturnValue = mclsDRM33.ssPost
            Case 304
                strFunctionReturnValue = mclsDRM34.ssPost
            Case 305
                strFunctionReturnValue = mclsDRM35.ssPost
            Case 306
                strFunctionReturnValue = mclsDRM36.ssPost
            Case Else
        End Select

        Return strFunctionReturnValue
    End Function


    ''' <summary>
    ''' Passes the existing document type and number plus the type for the new document, and returns
    ''' the wrapper's text result. An unhandled version returns an empty string.
    ''' </summary>
    Public Function ReverseDocument(ByVal strDocType As String, ByVal intDocNum As Integer, ByVal strNewDocType As String) As String
        Dim strFunctionReturnValue As String = ""

        Select Case DreamVersion
            Case 300
                strFunctionReturnValue = mclsDrm30.ssReverseDocument(strDocType, intDocNum, strNewDocType)
            Case 301
                strFunctionReturnValue = mclsDRM31.ssReverseDocument(strDocType, intDocNum, strNewDocType)
            Case 302
                strFunctionReturnValue = mclsDRM32.ssReverseDocument(strDocType, intDocNum, strNewDocType)
            Case 303
                strFunctionReturnValue = mclsDRM33.ssReverseDocument(strDocType, intDocNum, strNewDocType)
            Case 304
                strFunctionReturnValue = mclsDRM34.ssReverseDocument(strDocType, intDocNum, strNewDocType)
            Case 305
                strFunctionReturnValue = mclsDRM35.ssReverseDocument(strDocType, intDocNum, strNewDocType)
            Case 306
                strFunctionReturnValue = mclsDRM36.ssReverseDocument(strDocType, intDocNum, strNewDocType)
            Case Else
        End Select

        Return strFunctionReturnValue
    End Function


    ''' <summary>
    ''' Returns the wrapper's delete result. An unhandled version returns the initial False and
    ''' nothing is deleted.
    ''' </summary>
    Public Function DeleteDocument(ByVal strDocType As String, ByVal intDocNum As Integer) As Boolean
        Dim blnFunctionReturnValue As Boolean = False

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = mclsDrm30.ssDeleteDocument(strDocType, intDocNum)
            Case 301
                blnFunctionReturnValue = mclsDRM31.ssDeleteDocument(strDocType, intDocNum)
            Case 302
                blnFunctionReturnValue = mclsDRM32.ssDeleteDocument(strDocType, intDocNum)
            Case 303
                blnFunctionReturnValue = mclsDRM33.ssDeleteDocument(strDocType, intDocNum)
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssDeleteDocument(strDocType, intDocNum)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssDeleteDocument(strDocType, intDocNum)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssDeleteDocument(strDocType, intDocNum)
            Case Else
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Stores the wrapper's account identifier in mintAccountID and returns it, or returns -1 for
    ''' an unhandled version.
    ''' </summary>
    Public Function OpenAccount() As Integer
        Dim lngFunctionReturnValue As Integer = 0

        Select Case DreamVersion
            Case 300
                mintAccountID = mclsDrm30.ssOpenAccount()
                lngFunctionReturnValue = mintAccountID
            Case 301
                mintAccountID = mclsDRM31.ssOpenAccount()
                lngFunctionReturnValue = mintAccountID
            Case 302
                mintAccountID = mclsDRM32.ssOpenAccount()
                lngFunctionReturnValue = mintAccountID
            Case 303
                mintAccountID = mclsDRM33.ssOpenAccount()
                lngFunctionReturnValue = mintAccountID
            Case 304
                mintAccountID = mclsDRM34.ssOpenAccount()
                lngFunctionReturnValue = mintAccountID
            Case 305
                mintAccountID = mclsDRM35.ssOpenAccount()
                lngFunctionReturnValue = mintAccountID
            Case 306
                mintAccountID = mclsDRM36.ssOpenAccount()
                lngFunctionReturnValue = mintAccountID
            Case Else
                Return -1
        End Select

        Return lngFunctionReturnValue
    End Function


    ''' <summary>
    ''' blnFunctionReturnValue starts as the Boolean default, False. An unhandled version returns
    ''' False directly, without calling a wrapper.
    ''' </summary>
    Public Function GetAccount(ByVal strLedger As String, ByVal strAccount As String) As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = mclsDrm30.ssGetAccount(strLedger, strAccount)
            Case 301
                blnFunctionReturnValue = mclsDRM31.ssGetAccount(strLedger, strAccount)
            Case 302
                blnFunctionReturnValue = mclsDRM32.ssGetAccount(strLedger, strAccount)
            Case 303
                blnFunctionReturnValue = mclsDRM33.ssGetAccount(strLedger, strAccount)
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssGetAccount(strLedger, strAccount)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssGetAccount(strLedger, strAccount)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssGetAccount(strLedger, strAccount)
            Case Else
                Return False
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Passes the ledger and account code to the wrapper's ssNewAccount and returns its result, or
    ''' False for an unhandled version.
    ''' </summary>
    Public Function NewAccount(ByVal strLedger As String, ByVal strAccount As String) As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = mclsDrm30.ssNewAccount(strLedger, strAccount)
            Case 301
                blnFunctionReturnValue = mclsDRM31.ssNewAccount(strLedger, strAccount)
            Case 302
                blnFunctionReturnValue = mclsDRM32.ssNewAccount(strLedger, strAccount)
            Case 303
                blnFunctionReturnValue = mclsDRM33.ssNewAccount(strLedger, strAccount)
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssNewAccount(strLedger, strAccount)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssNewAccount(strLedger, strAccount)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssNewAccount(strLedger, strAccount)
            Case Else
                Return False
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' The defaults are applied here when the caller leaves them out: access 3, detail status "O"
    ''' and external allocation "N". All six values then go to every version unchanged.
    ''' </summary>
    Public Function SetAccountBasicItems(ByVal strTitle As String,
                                         Optional ByVal strInputAllowed As String = "",
                                         Optional ByVal strCurrency As String = "",
                                         Optional ByVal shtAccess As Short = 3,
                                         Optional ByVal strDetailStatus As String = "O",
                                         Optional ByVal strExternalAlloc As String = "N") As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = mclsDrm30.ssSetAccountBasicItems(strTitle, strInputAllowed, strCurrency, shtAccess, strDetailStatus, strExternalAlloc)
            Case 301
                blnFunctionReturnValue = mclsDRM31.ssSetAccountBasicItems(strTitle, strInputAllowed, strCurrency, shtAccess, strDetailStatus, strExternalAlloc)
            Case 302
                blnFunctionReturnValue = mclsDRM32.ssSetAccountBasicItems(strTitle, strInputAllowed, strCurrency, shtAccess, strDetailStatus, strExternalAlloc)
            Case 303
                blnFunctionReturnValue = mclsDRM33.ssSetAccountBasicItems(strTitle, strInputAllowed, strCurrency, shtAccess, strDetailStatus, strExternalAlloc)
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssSetAccountBasicItems(strTitle, strInputAllowed, strCurrency, shtAccess, strDetailStatus, strExternalAlloc)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssSetAccountBasicItems(strTitle, strInputAllowed, strCurrency, shtAccess, strDetailStatus, strExternalAlloc)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssSetAccountBasicItems(strTitle, strInputAllowed, strCurrency, shtAccess, strDetailStatus, strExternalAlloc)
            Case Else
                Return False
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Versions 300 to 302 receive eighteen arguments and never see strPhone2. Versions 303 to 306
    ''' receive all nineteen. A second phone number passed while DreamVersion is 300, 301 or 302 is
    ''' dropped without any error.
    ''' </summary>
    Public Function SetAccountAddressItems(ByVal strAddressName As String,
                                           ByVal strADDRESS1 As String,
                                           ByVal strPostTown As String,
                                           Optional ByVal strAddressFormat As String = "GB",
                                           Optional ByVal strPrename As String = "",
                                           Optional ByVal strAddress2 As String = "",
                                           Optional ByVal strAddress3 As String = "",
                                           Optional ByVal strCounty As String = "",
                                           Optional ByVal strCountry As String = "",
                                           Optional ByVal strPostCode1 As String = "",
                                           Optional ByVal strPostCode2 As String = "",
                                           Optional ByVal strContact As String = "",
                                           Optional ByVal strSalutation As String = "",
                                           Optional ByVal strTaxCtryCode As String = "GB",
                                           Optional ByVal strTaxNumber As String = "No",
                                           Optional ByVal strPhone As String = "",
                                           Optional ByVal strEmail As String = "",
                                           Optional ByVal strFax As String = "",
                                           Optional ByVal strPhone2 As String = "") As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = mclsDrm30.ssSetAccountAddressItems(strAddressName, strADDRESS1, strPostTown, strAddressFormat, strPrename, strAddress2, strAddress3, strCounty, strCountry, strPostCode1, strPostCode2, strContact, strSalutation, strTaxCtryCode, strTaxNumber, strPhone, strEmail, strFax)
            Case 301
                blnFunctionReturnValue = mclsDRM31.ssSetAccountAddressItems(strAddressName, strADDRESS1, strPostTown, strAddressFormat, strPrename, strAddress2, strAddress3, strCounty, strCountry, strPostCode1, strPostCode2, strContact, strSalutation, strTaxCtryCode, strTaxNumber, strPhone, strEmail, strFax)
            Case 302
                blnFunctionReturnValue = mclsDRM32.ssSetAccountAddressItems(strAddressName, strADDRESS1, strPostTown, strAddressFormat, strPrename, strAddress2, strAddress3, strCounty, strCountry, strPostCode1, strPostCode2, strContact, strSalutation, strTaxCtryCode, strTaxNumber, strPhone, strEmail, strFax)
            Case 303
                ' From this version on, strPhone2 is added as the nineteenth argument.
                blnFunctionReturnValue = mclsDRM33.ssSetAccountAddressItems(strAddressName, strADDRESS1, strPostTown, strAddressFormat, strPrename, strAddress2, strAddress3, strCounty, strCountry, strPostCode1, strPostCode2, strContact, strSalutation, strTaxCtryCode, strTaxNumber, strPhone, strEmail, strFax, strPhone2)
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssSetAccountAddressItems(strAddressName, strADDRESS1, strPostTown, strAddressFormat, strPrename, strAddress2, strAddress3, strCounty, strCountry, strPostCode1, strPostCode2, strContact, strSalutation, strTaxCtryCode, strTaxNumber, strPhone, strEmail, strFax, strPhone2)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssSetAccountAddressItems(strAddressName, strADDRESS1, strPostTown, strAddressFormat, strPrename, strAddress2, strAddress3, strCounty, strCountry, strPostCode1, strPostCode2, strContact, strSalutation, strTaxCtryCode, strTaxNumber, strPhone, strEmail, strFax, strPhone2)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssSetAccountAddressItems(strAddressName, strADDRESS1, strPostTown, strAddressFormat, strPrename, strAddress2, strAddress3, strCounty, strCountry, strPostCode1, strPostCode2, strContact, strSalutation, strTaxCtryCode, strTaxNumber, strPhone, strEmail, strFax, strPhone2)
            Case Else
                Return False
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Returns the wrapper's update result for the account, or False for an unhandled version.
    ''' </summary>
    Public Function UpdateAccount() As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = mclsDrm30.ssUpdateAccount()
            Case 301
                blnFunctionReturnValue = mclsDRM31.ssUpdateAccount()
            Case 302
                blnFunctionReturnValue = mclsDRM32.ssUpdateAccount()
            Case 303
                blnFunctionReturnValue = mclsDRM33.ssUpdateAccount()
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssUpdateAccount()
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssUpdateAccount()
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssUpdateAccount()
            Case Else
                Return False
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Returns the wrapper's close result. Unlike the input, allocation and order paths, it does
    ''' not reset mintAccountID.
    ''' </summary>
    Public Function CloseAccount() As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = mclsDrm30.ssCloseAccount
            Case 301
                blnFunctionReturnValue = mclsDRM31.ssCloseAccount
            Case 302
                blnFunctionReturnValue = mclsDRM32.ssCloseAccount
            Case 303
                blnFunctionReturnValue = mclsDRM33.ssCloseAccount
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssCloseAccount
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssCloseAccount
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssCloseAccount
            Case Else
                Return False
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Entity calls reach only versions 304 to 306. Every other value, including 300 to 303,
    ''' returns False without calling any wrapper.
    ''' </summary>
    Public Function AddNewEntity(ByVal strEntity As String) As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssAddNewEntity(strEntity)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssAddNewEntity(strEntity)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssAddNewEntity(strEntity)
            Case Else
                Return False
        End Select

        Return blnFunctionReturnValue
    End Function

    ''' <summary>
    ''' Hands the seven typed arrays to the wrapper as they are. Their lengths, and whether any of
    ''' them is Nothing, are not checked here.
    ''' </summary>
    Public Function SetEntityStandardItems(ByVal intINT As Integer(), ByVal dblFLOAT As Double(), ByVal dtDATE As Date(), ByVal strCHAR1 As String(), ByVal strCHAR16 As String(), ByVal strCHAR80 As String(), ByVal strCHAR254 As String()) As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssSetEntityStandardItems(intINT, dblFLOAT, dtDATE, strCHAR1, strCHAR16, strCHAR80, strCHAR254)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssSetEntityStandardItems(intINT, dblFLOAT, dtDATE, strCHAR1, strCHAR16, strCHAR80, strCHAR254)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssSetEntityStandardItems(intINT, dblFLOAT, dtDATE, strCHAR1, strCHAR16, strCHAR80, strCHAR254)
            Case Else
                Return False
        End Select

        Return blnFunctionReturnValue
    End Function

    ''' <summary>
    ''' Sets one named entity item from a string value. Only 304 to 306 reach a wrapper; other
    ''' versions return False.
    ''' </summary>
    Public Function SetEntityItemByName(ByVal strName As String, ByVal strValue As String) As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssSetEntityItemByName(strName, strValue)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssSetEntityItemByName(strName, strValue)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssSetEntityItemByName(strName, strValue)
            Case Else
                Return False
        End Select

        Return blnFunctionReturnValue
    End Function

    ''' <summary>
    ''' Returns the wrapper's entity update result for 304 to 306, or False for any other version.
    ''' </summary>
    Public Function UpdateAccountEntity() As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssUpdateAccountEntity()
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssUpdateAccountEntity()
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssUpdateAccountEntity()
            Case Else
                Return False
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Stores the wrapper's allocation identifier in mintAllocID and returns it, or returns -1 for
    ''' an unhandled version.
    ''' </summary>
    Public Function StartAllocation() As Integer
        Dim lngFunctionReturnValue As Integer = 0

        Select Case DreamVersion
            Case 300
                mintAllocID = mclsDrm30.ssStartAlloc
                lngFunctionReturnValue = mintAllocID
            Case 301
                mintAllocID = mclsDRM31.ssStartAlloc
                lngFunctionReturnValue = mintAllocID
            Case 302
                mintAllocID = mclsDRM32.ssStartAlloc()
                lngFunctionReturnValue = mintAllocID
            Case 303
                mintAllocID = mclsDRM33.ssStartAlloc()
                lngFunctionReturnValue = mintAllocID
            Case 304
                mintAllocID = mclsDRM34.ssStartAlloc()
                lngFunctionReturnValue = mintAllocID
            Case 305
                mintAllocID = mclsDRM35.ssStartAlloc()
                lngFunctionReturnValue = mintAllocID
            Case 306
                mintAllocID = mclsDRM36.ssStartAlloc()
                lngFunctionReturnValue = mintAllocID
            Case Else
                Return -1
        End Select

        Return lngFunctionReturnValue
    End Function


    ''' <summary>
    ''' Counts the rows strQuery produces by loading them all into a DataSet and reading the first
    ''' table's row count. It returns 0 when the query gives no rows. It opens its own SqlConnection
    ''' from strConnectstring and uses no wrapper, so it works even if ConnectExternal never ran.
    ''' </summary>
    Public Function CountItemsToAllocate(ByVal strConnectstring As String, ByVal strQuery As String) As Integer
        Dim intCount As Integer = 0
        Dim cnADONetConnection As SqlConnection
        cnADONetConnection = New SqlConnection
        cnADONetConnection.ConnectionString = strConnectstring
        ' Open is outside the Try, so a connection that fails to open throws straight to the
        ' caller and the Finally does not run for it.
        cnADONetConnection.Open()
        ' The connection is closed whether or not the query throws. An exception while filling
        ' the DataSet is passed on to the caller.
        Try
            'To read data we need a command object and a data adapter to fill a DataSet.
            Dim cmSelect As New SqlClient.SqlCommand(strQuery, cnADONetConnection)
            Dim daDataAdapter As New SqlClient.SqlDataAdapter
            Dim dsData As New DataSet("dsLookup")
            daDataAdapter.SelectCommand = cmSelect
            ' Fill puts the first result set in a table named Lookup. In this new DataSet that
            ' table is Tables(0), which is the one the next line reads.
            daDataAdapter.Fill(dsData, "Lookup")

            ' Only the first result set is counted. Further result sets from the same query go
            ' into extra tables and are not counted.
            intCount = dsData.Tables(0).Rows.Count

            If intCount > 0 Then
            End If
            'Clean up.
            daDataAdapter = Nothing
            dsData = Nothing
        Finally
            cnADONetConnection.Close()
        End Try

        Return intCount

    End Function


    ''' <summary>
    ''' Returns -1 when the query returns no rows. An error while filling the DataSet reaches the
    ''' caller. Returns 0
    ''' when the first column of the first row rounds to zero at four decimal places. Otherwise
    ''' it returns that value unrounded. Only the first row and first column are read.
    ''' </summary>
    Public Function CheckAllocationByQueryBalance(ByVal strConnectstring As String, ByVal strQuery As String) As Double
        ' Starts at -1, the value returned when the query gives no rows.
        Dim dblBalance As Double = -1

        Dim cnADONetConnection As SqlConnection

        cnADONetConnection = New SqlConnection
        cnADONetConnection.ConnectionString = strConnectstring
        ' Open is outside the Try, so a bad connection string or an unreachable server throws
        ' to the caller. Errors after this point close the connection and then reach the caller.
        cnADONetConnection.Open()
        Try
            'To read data we need a command object and a data adapter to fill a DataSet.
            Dim cmSelect As New SqlClient.SqlCommand(strQuery, cnADONetConnection)
            Dim daDataAdapter As New SqlClient.SqlDataAdapter
            Dim dsData As New DataSet("dsLookup")
            daDataAdapter.SelectCommand = cmSelect
            ' As in CountItemsToAllocate, the first result set lands in Tables(0), and only its
            ' first row and first column are read below.
            daDataAdapter.Fill(dsData, "Lookup")

            If dsData.Tables(0).Rows.Count = 0 Then
                dblBalance = -1
            Else
                If dsData.Tables(0).Rows.Count > 0 Then
                    ' The rounding only decides whether the balance counts as zero. For
                    ' example, 0.00003 rounds to 0 and returns 0, while 0.0002 is returned as
                    ' 0.0002 and 12.345678 is returned as 12.345678. A value that cannot be
                    ' converted to a number throws here, and the error reaches the caller.
                    If Math.Round(dsData.Tables(0).Rows(0).Item(0), 4) = 0 Then
                        dblBalance = 0
                    Else
                        ' CDbl converts whatever type the column holds. For example, a numeric
                        ' column holding 12.345678 comes back as the Double 12.345678.
                        dblBalance = CDbl(dsData.Tables(0).Rows(0).Item(0))
                    End If
                End If
            End If
            'Clean up.
            daDataAdapter = Nothing
            dsData = Nothing
        Finally
            cnADONetConnection.Close()
        End Try

        Return dblBalance

    End Function

    ''' <summary>
    ''' Asks the wrapper to select allocation rows for the nominal, the account and the where text.
    ''' It then allocates rows 0 to count - 1 one at a time and posts. For example, a count of 3
    ''' allocates rows 0, 1 and 2 and then calls ssAllocPost. At the first row that fails it returns
    ''' False at once: the later rows are not tried and ssAllocPost is not called. The allocation is
    ''' not closed here, so calling CloseAllocation is left to the caller.
    ''' </summary>
    Public Function CreateAllocation(ByVal strNominal As String, ByVal strAccount As String, ByVal strWhere As String) As Boolean
        Dim blnFunctionReturnValue As Boolean = False
        ' A Short holds at most 32767. If the wrapper returns a larger count, assigning it here
        ' throws an OverflowException.
        Dim shtRowCount As Short
        Dim shtRow As Short
        Dim blnWorked As Boolean = False

        Select Case DreamVersion
            Case 300
                shtRowCount = mclsDrm30.ssAllocSelectDetails(strNominal, strAccount, strWhere)
                ' -1 = not all allocate rows met query requirements
                ' 0 = Nothing passed selection criteria.
                ' Numeric = Numeric no of rows passed the selection critera 
                If shtRowCount = -1 Then
                    Return False
                End If
                ' With a count of 0 the loop body never runs, and the post below is still called.
                For shtRow = 0 To shtRowCount - 1
                    blnWorked = mclsDrm30.ssAllocateRow(shtRow)
                    If blnWorked = False Then
                        Return False
                    End If
                Next
                ' Reached only when every selected row was allocated. The post result becomes the
                ' method's result.
                blnFunctionReturnValue = mclsDrm30.ssAllocPost

            Case 301
                shtRowCount = mclsDRM31.ssAllocSelectDetails(strNominal, strAccount, strWhere)
                ' Versions 301 to 306 repeat the 300 branch: -1 stops before any row, and any
                ' failed row stops before the post.
                If shtRowCount = -1 Then Return False
                For shtRow = 0 To shtRowCount - 1
                    blnWorked = mclsDRM31.ssAllocateRow(shtRow)
                    If blnWorked = False Then Return False
                Next
                blnFunctionReturnValue = mclsDRM31.ssAllocPost

            Case 302
                shtRowCount = mclsDRM32.ssAllocSelectDetails(strNominal, strAccount, strWhere)
                If shtRowCount = -1 Then Return False
                For shtRow = 0 To shtRowCount - 1
                    blnWorked = mclsDRM32.ssAllocateRow(shtRow)
                    If blnWorked = False Then Return False
                Next
                blnFunctionReturnValue = mclsDRM32.ssAllocPost

            Case 303
                shtRowCount = mclsDRM33.ssAllocSelectDetails(strNominal, strAccount, strWhere)
                If shtRowCount = -1 Then Return False
                For shtRow = 0 To shtRowCount - 1
                    blnWorked = mclsDRM33.ssAllocateRow(shtRow)
                    If blnWorked = False Then Return False
                Next
                blnFunctionReturnValue = mclsDRM33.ssAllocPost

            Case 304
                shtRowCount = mclsDRM34.ssAllocSelectDetails(strNominal, strAccount, strWhere)
                If shtRowCount = -1 Then Return False
                For shtRow = 0 To shtRowCount - 1
                    blnWorked = mclsDRM34.ssAllocateRow(shtRow)
                    If blnWorked = False Then Return False
                Next
                blnFunctionReturnValue = mclsDRM34.ssAllocPost

            Case 305
                shtRowCount = mclsDRM35.ssAllocSelectDetails(strNominal, strAccount, strWhere)
                If shtRowCount = -1 Then Return False
                For shtRow = 0 To shtRowCount - 1
                    blnWorked = mclsDRM35.ssAllocateRow(shtRow)
                    If blnWorked = False Then Return False
                Next
                blnFunctionReturnValue = mclsDRM35.ssAllocPost

            Case 306
                shtRowCount = mclsDRM36.ssAllocSelectDetails(strNominal, strAccount, strWhere)
                If shtRowCount = -1 Then Return False
                For shtRow = 0 To shtRowCount - 1
                    blnWorked = mclsDRM36.ssAllocateRow(shtRow)
                    If blnWorked = False Then Return False
                Next
                blnFunctionReturnValue = mclsDRM36.ssAllocPost

            ' An unhandled version never selects, allocates or posts, and returns the initial
            ' False.
            Case Else
        End Select

        Return blnFunctionReturnValue
    End Function

    ''' <summary>
    ''' Returns the wrapper's allocation close result, or False for an unhandled version.
    ''' </summary>
    Public Function CloseAllocation() As Boolean
        Dim blnFunctionReturnValue As Boolean = False

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = mclsDrm30.ssCloseAlloc
            Case 301
                blnFunctionReturnValue = mclsDRM31.ssCloseAlloc
            Case 302
                blnFunctionReturnValue = mclsDRM32.ssCloseAlloc
            Case 303
                blnFunctionReturnValue = mclsDRM33.ssCloseAlloc
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssCloseAlloc
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssCloseAlloc
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssCloseAlloc
            Case Else
                blnFunctionReturnValue = False
        End Select

        Return blnFunctionReturnValue
    End Function

    ''' <summary>
    ''' Orders reach a wrapper only for 304 to 306. For 300 to 303 it resets mintOrderID to 0 and
    ''' returns 0. For any other unhandled value it returns -1.
    ''' </summary>
    Public Function OpenOrder() As Integer
        Dim lngFunctionReturnValue As Integer = 0

        Select Case DreamVersion
            Case 300
                mintOrderID = 0
            Case 301
                mintOrderID = 0
            Case 302
                mintOrderID = 0
            Case 303
                mintOrderID = 0
            Case 304
                mintOrderID = mclsDRM34.ssOpenOrder()
                lngFunctionReturnValue = mintOrderID
            Case 305
                mintOrderID = mclsDRM35.ssOpenOrder()
                lngFunctionReturnValue = mintOrderID
            Case 306
                mintOrderID = mclsDRM36.ssOpenOrder()
                lngFunctionReturnValue = mintOrderID
            Case Else
                Return -1
        End Select

        Return lngFunctionReturnValue
    End Function


    ''' <summary>
    ''' Versions 300 to 303 return False without calling anything, the same as an unhandled version.
    ''' For 304 to 306 the optional document number defaults to 0 and is passed on as 0.
    ''' </summary>
    Public Function StartOrder(ByVal strOrderType As String, ByVal strTranType As String, Optional ByVal intDocNum As Integer = 0) As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = False
            Case 301
                blnFunctionReturnValue = False
            Case 302
                blnFunctionReturnValue = False
            Case 303
                blnFunctionReturnValue = False
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssStartOrder(strOrderType, strTranType, intDocNum)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssStartOrder(strOrderType, strTranType, intDocNum)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssStartOrder(strOrderType, strTranType, intDocNum)
            Case Else
                blnFunctionReturnValue = False
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Passes no arguments to the wrapper. It returns the wrapper's result for 304 to 306, and
    ''' False for every other version.
    ''' </summary>
    Public Function SetOrderOptions() As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = False
            Case 301
                blnFunctionReturnValue = False
            Case 302
                blnFunctionReturnValue = False
            Case 303
                blnFunctionReturnValue = False
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssSetOrderOptions()
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssSetOrderOptions()
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssSetOrderOptions()
            Case Else
                blnFunctionReturnValue = False
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Passes the ledger, the account, the order date and the two address values to 304 to 306
    ''' unchanged. Other versions return False.
    ''' </summary>
    Public Function SetBasicOrderItems(ByVal strLedger As String, ByVal strAccount As String, ByVal dtOrderDate As Date, ByVal strInvAdd As String, ByVal strDelyAdd As String) As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = False
            Case 301
                blnFunctionReturnValue = False
            Case 302
                blnFunctionReturnValue = False
            Case 303
                blnFunctionReturnValue = False
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssSetBasicOrderItems(strLedger, strAccount, dtOrderDate, strInvAdd, strDelyAdd)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssSetBasicOrderItems(strLedger, strAccount, dtOrderDate, strInvAdd, strDelyAdd)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssSetBasicOrderItems(strLedger, strAccount, dtOrderDate, strInvAdd, strDelyAdd)
            Case Else
                blnFunctionReturnValue = False
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Passes eighteen arguments in declaration order. dblValue is passed beside the price and
    ''' quantity and is not worked out from them here. For example, price 2.5, quantity 4 and value
    ''' 9 reach the wrapper as 2.5, 4 and 9.
    ''' </summary>
    Public Function AddOrderItem(ByVal intRowNumber As Integer, ByVal strLedger As String, ByVal strAccount As String,
                                 ByVal strProduct As String, ByVal strDescription As String, ByVal strFullDesc As String, ByVal dblPrice As Double,
                                 ByVal dblQuantity As Double, ByVal dblValue As Double, ByVal dtDueDate As Date, ByVal strNominalCode As String,
                                 ByVal strAccount1Code As String, ByVal strAccount2Code As String, ByVal strYearCode As String,
                                 ByVal strPeriod As String, ByVal strUF1 As String, ByVal strUF2 As String, ByVal strUF3 As String) As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = False
            Case 301
                blnFunctionReturnValue = False
            Case 302
                blnFunctionReturnValue = False
            Case 303
                blnFunctionReturnValue = False
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssAddOrderItem(intRowNumber, strLedger, strAccount, strProduct, strDescription, strFullDesc,
                                                                  dblPrice, dblQuantity, dblValue, dtDueDate, strNominalCode, strAccount1Code,
                                                                  strAccount2Code, strYearCode, strPeriod, strUF1, strUF2, strUF3)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssAddOrderItem(intRowNumber, strLedger, strAccount, strProduct, strDescription, strFullDesc,
                                                                  dblPrice, dblQuantity, dblValue, dtDueDate, strNominalCode, strAccount1Code,
                                                                  strAccount2Code, strYearCode, strPeriod, strUF1, strUF2, strUF3)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssAddOrderItem(intRowNumber, strLedger, strAccount, strProduct, strDescription, strFullDesc,
                                                                  dblPrice, dblQuantity, dblValue, dtDueDate, strNominalCode, strAccount1Code,
                                                                  strAccount2Code, strYearCode, strPeriod, strUF1, strUF2, strUF3)
            Case Else
                blnFunctionReturnValue = False
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Validates the single row given by intRowNumber for 304 to 306. Other versions return False
    ''' without calling a wrapper.
    ''' </summary>
    Public Function ValidateOrderRow(ByVal intRowNumber As Integer) As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = False
            Case 301
                blnFunctionReturnValue = False
            Case 302
                blnFunctionReturnValue = False
            Case 303
                blnFunctionReturnValue = False
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssValidateOrderRow(intRowNumber)
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssValidateOrderRow(intRowNumber)
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssValidateOrderRow(intRowNumber)
            Case Else
                blnFunctionReturnValue = False
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Validates the whole order for 304 to 306. Other versions return False.
    ''' </summary>
    Public Function ValidateOrder() As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = False
            Case 301
                blnFunctionReturnValue = False
            Case 302
                blnFunctionReturnValue = False
            Case 303
                blnFunctionReturnValue = False
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssValidateOrder()
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssValidateOrder()
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssValidateOrder()
            Case Else
                blnFunctionReturnValue = False
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' For 304 to 306 it reads the new order number right after posting, whether or not the post
    ''' reported success, so NewOrderNumber reflects the latest post attempt. Versions 300 to 303
    ''' leave the stored number unchanged.
    ''' </summary>
    Public Function PostOrder() As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = False
            Case 301
                blnFunctionReturnValue = False
            Case 302
                blnFunctionReturnValue = False
            Case 303
                blnFunctionReturnValue = False
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssPostOrder()
                mstrNewOrderNumber = mclsDRM34.ssNewOrderNumber
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssPostOrder()
                mstrNewOrderNumber = mclsDRM35.ssNewOrderNumber
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssPostOrder()
                mstrNewOrderNumber = mclsDRM36.ssNewOrderNumber
            Case Else
                blnFunctionReturnValue = False
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Does not clear mstrNewOrderNumber, so NewOrderNumber still returns the last captured number
    ''' after the order is closed.
    ''' </summary>
    Public Function CloseOrder() As Boolean
        Dim blnFunctionReturnValue As Boolean

        Select Case DreamVersion
            Case 300
                blnFunctionReturnValue = False
            Case 301
                blnFunctionReturnValue = False
            Case 302
                blnFunctionReturnValue = False
            Case 303
                blnFunctionReturnValue = False
            Case 304
                blnFunctionReturnValue = mclsDRM34.ssCloseOrder()
            Case 305
                blnFunctionReturnValue = mclsDRM35.ssCloseOrder()
            Case 306
                blnFunctionReturnValue = mclsDRM36.ssCloseOrder()
            Case Else
                blnFunctionReturnValue = False
        End Select

        Return blnFunctionReturnValue
    End Function


    ''' <summary>
    ''' Has no As clause, so its return type is Object, and callers get the string back typed as
    ''' Object. Unlike the other text methods, an unhandled version gives a fixed non-empty message
    ''' instead of an empty string.
    ''' </summary>
    Public Function GetVBErrorText()
        Dim strFunctionReturnValue As String = ""

        Select Case DreamVersion
            Case 300
                strFunctionReturnValue = mclsDrm30.ssGetVBErrorText
            Case 301
                strFunctionReturnValue = mclsDRM31.ssGetVBErrorText
            Case 302
                strFunctionReturnValue = mclsDRM32.ssGetVBErrorText
            Case 303
                strFunctionReturnValue = mclsDRM33.ssGetVBErrorText
            Case 304
                strFunctionReturnValue = mclsDRM34.ssGetVBErrorText
            Case 305
                strFunctionReturnValue = mclsDRM35.ssGetVBErrorText
            Case 306
                strFunctionReturnValue = mclsDRM36.ssGetVBErrorText
            Case Else
                Return "Unsupported version of Dream!"
        End Select

        Return strFunctionReturnValue

    End Function
    '==========================================================================================
    '= Properties
    '==========================================================================================

    Public Property DreamUserName() As String
        Get
            Return mstrDreamUserName
        End Get
        Set(ByVal value As String)
            ' Stored only. ConnectExternal reads it, so a new value reaches a wrapper only on the
            ' next connect.
            mstrDreamUserName = value
        End Set
    End Property


    Public Property DreamPassword() As String
        Get
            Return mstrDreamPassword
        End Get
        Set(ByVal value As String)
            ' Kept as a plain field and passed to ssConnect only when ConnectExternal runs.
            mstrDreamPassword = value
        End Set
    End Property


    Public Property DreamDatabaseName() As String
        Get
            Return mstrDreamDatabaseName
        End Get
        Set(ByVal value As String)
            ' Read only by ConnectExternal, where it is the second argument to ssConnect.
            mstrDreamDatabaseName = value
        End Set
    End Property


    Public Property DreamServerName() As String
        Get
            Return mstrDreamServerName
        End Get
        Set(ByVal value As String)
            ' Read only by ConnectExternal, where it is the first argument to ssConnect.
            mstrDreamServerName = value
        End Set
    End Property


    Public Property DreamCompany() As String
        Get
            Return mstrDreamCompany
        End Get
        Set(ByVal value As String)
            ' Read only by ConnectExternal, where it is the last argument to ssConnect.
            mstrDreamCompany = value
        End Set
    End Property


    Public Property DreamVersion() As Integer
        Get
            Return mintDreamVersion
        End Get
        Set(ByVal value As Integer)
            ' Setting the version neither creates nor releases any wrapper. After a change every
            ' method uses the field for the new value, which is Nothing unless ConnectExternal ran
            ' under that version.
            mintDreamVersion = value
        End Set
    End Property

    ''' <summary>
    ''' For 304 to 306 it returns the number captured by the last PostOrder, or Nothing if PostOrder
    ''' has not run yet. For 300 to 303 and unhandled versions it returns an empty string, even if a
    ''' number was captured earlier under another version.
    ''' </summary>
    Public ReadOnly Property NewOrderNumber() As String
        Get
            Select Case DreamVersion
                Case 300
                    Return ""
                Case 301
                    Return ""
                Case 302
                    Return ""
                Case 303
                    Return ""
                Case 304
                    Return mstrNewOrderNumber
                Case 305
                    Return mstrNewOrderNumber
                Case 306
                    Return mstrNewOrderNumber
                Case Else
                    Return ""
            End Select

        End Get
    End Property

End Class
