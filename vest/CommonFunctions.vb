Public Module CommonFunctions

    ' Upper case, with Nothing read as blank.
    Public Function UCaseN(ByVal text As String) As String
        Return UCase(If(text, ""))
    End Function

    Public Function GetGUID() As String
        Return Guid.NewGuid().ToString("B").ToUpper()
    End Function

End Module
