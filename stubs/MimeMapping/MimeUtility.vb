' Stands in for the NuGet package MimeMapping (not served here): only MimeUtility.GetMimeMapping,
' which the services library calls, handed on to System.Web.MimeMapping.

Public NotInheritable Class MimeUtility
    Public Shared Function GetMimeMapping(file As String) As String
        Return System.Web.MimeMapping.GetMimeMapping(file)
    End Function
End Class
