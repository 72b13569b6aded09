Module Kernel
    ''' <summary>
    ''' Whole seconds from 1970-01-01 00:00 UTC to the given time, which may be local.
    ''' </summary>
    Public Function time2unixTime(time As DateTime) As Long
        Return New DateTimeOffset(time).ToUnixTimeSeconds()
    End Function
End Module
