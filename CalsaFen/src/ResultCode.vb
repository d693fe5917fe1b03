''' <summary>
''' A two-state outcome; Failed comes first and so equals zero, which is also the value of an unset
''' ResultCode.
''' </summary>
Friend Enum ResultCode
    Failed
    Succeeded
End Enum
