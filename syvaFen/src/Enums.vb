Public Enum TextType
    unknown = 0
    WordDoc = 1
    HTML = 2
    RTF = 3
End Enum
Public Enum TextUsage
    Internal = 1
    Attachment = 2
End Enum

Public Enum DocStatus
    UnderConstruction = 0
    Completed = 1
    Released = 2
    Unknown = 9
End Enum
''' <summary>
''' Approver and Expert take the implicit values 2 and 3.
''' </summary>
Public Enum DocUserRole
    Debriefer = 1
    Approver
    Expert
End Enum
''' <summary>
''' Counting starts at 1, so the default zero matches no named right.
''' </summary>
Public Enum UserRight
    isAdmin = 1
    isDebriefer
    isApprover
    isExpert
End Enum
