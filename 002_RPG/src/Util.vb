Imports System.Text

Module Util

    ''' <summary>
    ''' GetEncoding throws if the system lacks a Shift-JIS code page.
    ''' </summary>
    Function GetINIStreamEncoding() As Encoding
        Return Encoding.GetEncoding("Shift-JIS")
    End Function

    ''' <summary>
    ''' Appends the message as one line to RPG.log in the working directory.
    ''' </summary>
    Sub Logging(ByVal message As String)
        System.IO.File.AppendAllText("RPG.log", message & Environment.NewLine, GetINIStreamEncoding())
    End Sub
End Module
