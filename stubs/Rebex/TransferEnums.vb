' Stand-in for Rebex.IO transfer options (not the real product): only the values that
' FenbeNix.Common's clsSFTP passes to Sftp.Download.
Namespace Rebex.IO

    Public Enum TraversalMode
        Recursive = 0
        NonRecursive = 1
        MatchFilesShallow = 2
        MatchFilesDeep = 3
    End Enum

    Public Enum TransferMethod
        Copy = 0
        Move = 1
    End Enum

    Public Enum ActionOnExistingFiles
        ThrowException = 0
        OverwriteAll = 1
        SkipAll = 2
        OverwriteOlder = 3
    End Enum

End Namespace
