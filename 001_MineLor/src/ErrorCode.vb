''' <summary>
''' Index of a message in AppEnvironment.CommonMessage, in that array's order.
''' </summary>
Public Enum ErrorCode As Integer
    Required = 0
    Invalid = 1
    SelectAtLeastOne = 2
    PasswordMismatch = 3
    AreYouSure = 4
    NotAdministrator = 5
    Calculating = 6
End Enum
