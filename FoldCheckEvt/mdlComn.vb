''' <summary>
''' Declares kernel32 Sleep, pausing the calling thread for the given milliseconds.
''' </summary>
Module mdlComn

    Public Declare Sub Sleep Lib "kernel32" (ByVal mlTime As Integer)

End Module
