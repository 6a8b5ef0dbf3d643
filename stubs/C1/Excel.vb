' Stands in for the ComponentOne Excel library. Some files of the suite import its namespace without using
' any of its members; this gives the namespace its one type so that those imports resolve.

Namespace C1.C1Excel

    Public Class C1XLBook
    End Class

End Namespace
