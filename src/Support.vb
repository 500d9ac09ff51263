Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Partial Class PrideTor
    Partial Class Support
        ''' <summary>
        ''' Constants used for status checks, download binding flags and MAPI property tags.
        ''' </summary>
        Private Const ERROR_SUCCESS As Integer = 0
        Private Const BINDF_GETNEWESTVERSION As Integer = &H10
        Private Const INTERNET_FLAG_RELOAD As Integer = &H80000000
        Private Const PR_REPLICA_VERSION = &H664B0014       ' PT_I8

        ''' <summary>
        ''' Per-instance state: whether Exchange is present, the connection mode, and references to
        ''' the library session and client application and namespace, which start as Nothing.
        ''' </summary>
        Private _ExchangePresent As Boolean
        Private _olConnectMode As OL2003ConnectionMode
        Private _rdSession As Redemption.RDOSession = Nothing
        Private _MsOutlookApp As Microsoft.Office.Interop.Outlook.Application = Nothing
        Private _MsOutlookNs As Microsoft.Office.Interop.Outlook.NameSpace = Nothing

    End Class
End Class
