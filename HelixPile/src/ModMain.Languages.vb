Partial Module ModMain
    ''' <summary>Program languages in LangNumber order (0 English, 1 Italian); Turkish has no translation.</summary>
    Public Enum PLangs
        ENG = 0
        ITA = 1
        TUR = 2
    End Enum
    ''' <summary>The current program language.</summary>
    Public ReadOnly Property pLang As PLangs
        Get
            Return CType(LangNumber, PLangs)
        End Get
    End Property
End Module
