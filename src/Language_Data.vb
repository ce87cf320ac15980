Namespace pRoMiSeLanguage

    ' The page only declares a list of these; it reads no member.
    Public Class Language_Data
    End Class

End Namespace
