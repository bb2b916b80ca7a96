Namespace Passwordstate
    Public Module Common
        ''' <summary>
        ''' Returns a fixed inline style block that gives the page body a sans-serif font.
        ''' </summary>
        Public Function ReturnCSSStyling() As String
            Return "<style>body { font-family: sans-serif; }</style>"
        End Function
    End Module
End Namespace
