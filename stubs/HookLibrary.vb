' Stand-in for the maker's keyboard-hook library: only KeyStroke, the type of the hotkey hook's
' parameter, which the module takes and does not read.
Namespace HookLibrary

    Public Class KeyStroke
    End Class

End Namespace
