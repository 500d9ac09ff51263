Imports ReplyAll.PrideTor

Partial Friend Class ThisApp
    '//----------------------------------------------------------------------------------------------------
    Friend Class Globals

    End Class
End Class
