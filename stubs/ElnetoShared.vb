' Small working replacement for the maker's shared library: the application title, the language
' strings, the message box and the log. The engine's stand-in runs without a window, so messages go
' to standard error and log entries to standard output.

Namespace ElnetoShared

    Public Module CYSUtil
        ''' <summary>The application title under which every module keeps its settings.</summary>
        Public Function YSUtil_GetAppTitle() As String
            Return "ElnetoInterfaceEngine"
        End Function

        ''' <summary>
        ''' Fills the strings with the language-strings file of the section, "section.lang" beside the
        ''' program: one "id=text" a line, the text taken as it stands after the first "=".
        ''' </summary>
        Public Sub YSUtil_LoadLanguageStrings(ByRef strings As Dictionary(Of String, String), ByVal section As String)
            strings = New Dictionary(Of String, String)
            For Each line As String In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, section & ".lang"))
                Dim pos As Integer = line.IndexOf("="c)
                If pos > 0 Then strings(line.Substring(0, pos)) = line.Substring(pos + 1)
            Next
        End Sub

        ''' <summary>The language string with that id.</summary>
        Public Function YSUtil_GetHelpForControl(ByVal strings As Dictionary(Of String, String), ByVal id As String) As String
            Return strings(id)
        End Function

        ''' <summary>Tells the user: writes the title and the prompt to standard error, and answers OK.</summary>
        Public Function YSUtil_MsgBox(ByVal prompt As String, ByVal buttons As MsgBoxStyle, ByVal title As String) As MsgBoxResult
            Console.Error.WriteLine(title & ": " & prompt)
            Return MsgBoxResult.Ok
        End Function

        ''' <summary>The user named by a volume licence. There is no volume licence here, so there is no user.</summary>
        Public Function YSUtil_GetUserNameFromVolumeLicenses() As String
            Return ""
        End Function
    End Module

    Public Class CLog
        ''' <summary>Writes the entry as one line to standard output.</summary>
        Public Sub SaveMessage(ByVal section As String, ByVal functionName As String, ByVal message As String, ByVal flag As Boolean)
            Console.WriteLine("[" & section & "] " & functionName & ": " & message)
        End Sub
    End Class

End Namespace
