''' <summary>
''' Fixed integer unit codes; changing a value changes which unit matches.
''' </summary>
Module UNITS
    Friend Const Percent As Integer = 1342
    Friend Enum Length
        mm = 1013
        inch = 1019 ' inch (hauptsächlich in USA verwendet)
    End Enum
    Friend Enum VolumeFlow
        m3_sec = 1347 'cubic meter per second
        m3_hour = 1349 'cubic meter per hour
        liter_sec = 1351 'liter per second
    End Enum

End Module
