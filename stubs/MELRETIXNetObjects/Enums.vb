' Stand-in for the MELRETIX ledger's .NET API (MELRETIXNetObjects): the data types, states, modes,
' posting option values and update results that FenbeNix.Common names.
Namespace MELRETIXNetObjects

    ''' <summary>The kinds of ledger record a data item can hold.</summary>
    Public Enum DataTypes
        DOCUMENT_HEADER
        DOCUMENT_DETAIL
        DOCUMENT_USERFIELD
        ACCOUNT
    End Enum

    ''' <summary>New: not yet kept by the ledger; Load: read from the ledger; Deleted: marked for deletion.</summary>
    Public Enum DataStates
        DataState_New
        DataState_Load
        DataState_Deleted
    End Enum

    Public Class MELRETIXNetSystem
        Public Enum AppModes
            AppMode_Interactive
            AppMode_API
        End Enum
    End Class

    Public Class MELRETIXBusinessObjectBase
        Public Enum StatusUpdateResult
            DataOperation_Success
            DataOperation_Failed
        End Enum
    End Class

End Namespace
