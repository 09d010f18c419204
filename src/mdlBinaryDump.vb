''' <summary>
''' Declares three Long error code constants for shared use elsewhere.
''' </summary>
Public Module mdlBinaryDump

    ' Error constant definitions
    Public Const NODATA As Long = &HDDDD
    Public Const SUSPEND As Long = &HFEFE
    Public Const NONE As Long = &HFFFF
  
End Module
