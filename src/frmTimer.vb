''' <summary>
''' Only hosts the Timer component used by PrideTorTask.Timer and has no code of its own.
''' </summary>
Friend Class frmTimer

End Class
