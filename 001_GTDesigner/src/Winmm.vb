''' <summary>
''' Imports winmm.dll timer calls that set and release the system timer resolution in milliseconds
''' and read the millisecond time count.
''' </summary>
Class Winmm
    Declare Function timeBeginPeriod Lib "winmm.dll" Alias "timeBeginPeriod" (uMilliseconds As UInteger) As UInteger
    Declare Function timeEndPeriod Lib "winmm.dll" Alias "timeEndPeriod" (uMilliseconds As UInteger) As UInteger
    Declare Function timeGetTime Lib "winmm.dll" Alias "timeGetTime" () As UInteger
End Class
