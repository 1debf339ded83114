''' <summary>
''' Six drive type codes stored as bytes, numbered zero through five.
''' </summary>
Public Enum JalberaDriveTypes As Byte
    VX51HR
    VX51HO
    VX51HE
    VX55HO
    VX55HR
    VX55HE
End Enum
