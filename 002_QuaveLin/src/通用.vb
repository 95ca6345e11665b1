''' <summary>
''' Holds program-wide shared state, two Boolean flags and one String, visible to all code.
''' </summary>
Module 通用
    Public FormUnloaded, IsValidated As Boolean
    Public AppPath As String
End Module
