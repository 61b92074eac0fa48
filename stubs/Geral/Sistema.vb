' Stand-in for the company library's Sistema class, which LigaBD creates and releases; none of
' its members is called.
Public Class Sistema

End Class
