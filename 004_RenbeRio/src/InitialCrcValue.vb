''' <summary>
''' The underlying type is Integer, so NonZero1 holds 65535, not -1.
''' </summary>
Public Enum InitialCrcValue
  Zeros = &H0
  NonZero1 = &HFFFF
  NonZero2 = &H1D0F
End Enum
