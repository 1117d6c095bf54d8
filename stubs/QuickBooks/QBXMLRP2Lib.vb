' SHELL - QuickBooks desktop request processor stand-in (to be filled by issue 5).
Namespace QBXMLRP2Lib
    Public Enum QBFileMode
        qbFileOpenSingleUser = 0
        qbFileOpenMultiUser = 1
        qbFileOpenDoNotCare = 2
    End Enum

    Public Class RequestProcessor2Class
    End Class
End Namespace

Namespace QBPOSXMLRPLib
    Public Class RequestProcessorClass
    End Class
End Namespace
