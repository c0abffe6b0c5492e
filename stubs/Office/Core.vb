' Stand-in for Microsoft.Office.Core (office.dll): the enum values the program names.
Namespace Microsoft.Office.Core
    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
    End Enum

    Public Enum MsoAutomationSecurity
        msoAutomationSecurityForceDisable = 3
    End Enum
End Namespace
