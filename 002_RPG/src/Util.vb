Imports System.Text

Module Util

    ''' <summary>
    ''' GetEncoding throws if the system lacks a Shift-JIS code page.
    ''' </summary>
    Function GetINIStreamEncoding() As Encoding
        Return Encoding.GetEncoding("Shift-JIS")
    End Function
End Module
