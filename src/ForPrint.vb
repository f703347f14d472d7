''' <summary>
''' Holds shared numeric state as public module fields, each starting at zero because none has an
''' initializer.
''' </summary>
Module ForPrint
    Public LeftDivitions As Short
    Public RightDivitions As Short
    Public LeftStep As Single
    Public RightStep As Single
    Public TotalLeft_value As Single
    Public TotalRight_value As Single
    Public TraceStartPrint As Long
    Public PDFO As Short
    Public PDFF As Short
End Module
