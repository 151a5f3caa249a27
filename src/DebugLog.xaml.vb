''' <summary>
''' Declares the DebugLOG class, which defines no fields, methods or behavior of its own.
''' </summary>
Public Class DebugLOG

End Class
