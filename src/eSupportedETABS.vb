'Global data
Public Enum eSupportedETABS
    ''' <summary>
    ''' Descriptions hold each member's version number as text.
    ''' </summary>
    <System.ComponentModel.Description("13")> ETABSv13 = 0
    <System.ComponentModel.Description("15")> ETABSv15 = 1
    <System.ComponentModel.Description("16")> ETABSv16 = 2
    ''' <summary>
    ''' NotSupported uses "-1" in place of a version number.
    ''' </summary>
    <System.ComponentModel.Description("-1")> NotSupported = 3
End Enum
