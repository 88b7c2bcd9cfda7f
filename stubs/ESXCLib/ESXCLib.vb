' Stand-in for the ESXCLib library that ships with the estimating program and can't be had here.
' It does not decrypt: a package's XACTDOC.ZIPXML is taken to be a plain zip already.
Public Class ESXCLib
    Public Shared Sub DecryptToFile(ByVal Source As String, ByVal Destination As String)
        System.IO.File.Copy(Source, Destination)
    End Sub
End Class
