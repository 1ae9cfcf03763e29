' Stand-in for the maker's separate VALSALOR.Tools library: only the members this library calls.

''' <summary>
''' Result of one call. A reset result reads as successful.
''' </summary>
Public Class JF_Return_cls
    Public Property ResultBol As Boolean

    Sub New()
        ResetToDefaultValues()
    End Sub

    Sub ResetToDefaultValues()
        ResultBol = True
    End Sub
End Class
