' Builds text for SQL statements and for user messages. GetStringFormParam turns one value into a
' SQL literal and appends it to a running comma-separated list, and GetStringFormParams passes
' both of its arrays through it in order. GetResourceMsg reads a resource string and fills its
' <%n> placeholders through ParseParams. When the resource is missing, it uses the not-found
' message instead.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text

Public Class Functions

  ''' <summary>
  ''' Template used when a requested resource name does not exist; its first placeholder receives
  ''' that missing name.
  ''' </summary>
  Private Shared notFoundMessage As String = My.Resources.EX_MSG_NOTFOUND
  ''' <summary>
  ''' Fixed en-US culture (LCID 1033), so Decimal, Single and Double literals always use '.' as
  ''' the separator whatever the thread culture.
  ''' </summary>
  Private Shared sqlCulture As CultureInfo = CultureInfo.GetCultureInfo(1033)

  Public Shared Function GetResourceMsg(ByVal resName As String, ByVal params() As String) As String

    Dim resM As String = My.Resources.Resources.ResourceManager.GetString(resName)
    If Not resM Is Nothing Then
      Return ParseParams(resM, params)
    Else
      Return ParseParams(notFoundMessage, New String() {resName})
    End If

  End Function

  Friend Shared Function GetStringFormParam(ByVal param As Object) As String
    Return GetStringFormParam(param, "")
  End Function

  ''' <summary>
  ''' Appends the SQL literal for param to str, putting ", " first when str already holds text, and
  ''' returns the longer string; callers chain calls by passing the previous result back in.
  ''' </summary>
  Friend Shared Function GetStringFormParam(ByVal param As Object, ByVal str As String) As String

    If str <> "" Then str &= ", "

    ' Nothing, DBNull and an empty String or Char all render as the keyword null.
    If param Is Nothing OrElse IsDBNull(param) OrElse (TypeOf param Is String Or TypeOf param Is Char) AndAlso param = "" Then
      str &= "null"
    Else
      If TypeOf param Is String Then
        ' Strings are trimmed first, so text of only spaces also becomes null; single quotes are
        ' doubled and the text wrapped as a Unicode literal, e.g. O'Brien becomes N'O''Brien'.
        param = CType(param, String).Trim
        If param = "" Then
          str &= "null"
        Else
          Dim s As String = CType(param.Replace("'", "''"), String)
          str &= "N'" & s & "'"
        End If
      ElseIf TypeOf param Is Char Then
        ' A Char with code 0 counts as no value.
        If Asc(param) = 0 OrElse param = "" Then
          str &= "null"
        Else
          str &= "N'" & CStr(param).Replace("'", "''") & "'"
        End If
      ElseIf TypeOf param Is Date Then
        ' Dates are written as a quoted yyyyMMdd HH:mm:ss.fff string with zero padding, which does
        ' not depend on the thread culture.
        str &= "'" & CType(param, Date).Year & Format(CType(param, Date).Month, "00") & Format(CType(param, Date).Day, "00") & " " &
               Format(CType(param, Date).Hour, "00") & ":" & Format(CType(param, Date).Minute, "00") & ":" &
               Format(param.Second, "00") & "." & Format(param.Millisecond, "000") & "'"
      ElseIf TypeOf param Is Boolean Then
        ' Booleans become the bit values 1 or 0.
        str &= IIf(param, 1, 0)
      ElseIf TypeOf param Is Decimal Then
        str &= CType(param, Decimal).ToString(sqlCulture)
      ElseIf TypeOf param Is Guid Then
        str &= "'" & param.ToString & "'"
      ElseIf TypeOf param Is Array Then
        ' Arrays become a hex binary literal, each element converted to Byte and written as two
        ' digits; e.g. bytes 10 and 255 give 0x0AFF.
        Dim a As Array = param
        Dim sb As New StringBuilder((a.Length * 2))
        For Each b As Byte In a
          ' Hex drops leading zeros, so values below 16 are padded by hand to keep two digits per
          ' byte.
          If b < 16 Then
            sb.Append("0" & Hex(b))
          Else
            sb.Append(Hex(b))
          End If
        Next
        str &= "0x" & sb.ToString()
      ElseIf TypeOf param Is Byte OrElse TypeOf param Is SByte OrElse TypeOf param Is Short OrElse TypeOf param Is UShort OrElse
             TypeOf param Is Integer OrElse TypeOf param Is UInteger OrElse TypeOf param Is Long OrElse TypeOf param Is ULong OrElse
             TypeOf param Is Single OrElse TypeOf param Is Double Then
        str &= Convert.ToString(param, sqlCulture)
      Else
        ' Any other type is quoted from its ToString text, with single quotes doubled.
        str &= "N'" & param.ToString().Replace("'", "''") & "'"
      End If
    End If

    Return str

  End Function

  ''' <summary>
  ''' Produces one comma-separated literal list from params followed by addParams; either may be
  ''' Nothing or empty, and if both are, the result is an empty string.
  ''' </summary>
  Friend Shared Function GetStringFormParams(ByVal params() As Object, ByVal addParams() As Object) As String

    Dim str As String = ""
    If Not params Is Nothing AndAlso params.Length <> 0 Then
      For i As Integer = 0 To params.Length - 1
        str = GetStringFormParam(params(i), str)
      Next
    End If
    If Not addParams Is Nothing AndAlso addParams.Length <> 0 Then
      For i As Integer = 0 To addParams.Length - 1
        str = GetStringFormParam(addParams(i), str)
      Next
    End If

    Return str

  End Function

  ''' <summary>
  ''' Replaces each &lt;%n&gt; token in msg with params(n-1), n being 1-based; e.g. "Table
  ''' &lt;%1&gt; not found" with {"X"} becomes "Table X not found".
  ''' </summary>
  Private Shared Function ParseParams(ByVal msg As String, ByVal params() As String) As String
    Dim s As Integer = -1
    s = msg.IndexOf("<%")
    Do While s <> -1
      Dim n As Integer = msg.IndexOf(">", s)
      If n = -1 Then Exit Do

      Dim sParNo As String = msg.Substring(s + 2, n - s - 2)
      Dim sParValue As String
      ' A non-numeric token, an index outside params, or a Nothing entry is replaced with an empty
      ' string.
      If Not IsNumeric(sParNo) Then
        sParValue = ""
      Else
        Dim i As Integer = CInt(sParNo) - 1
        If i >= 0 AndAlso Not params Is Nothing AndAlso i <= params.Length - 1 Then
          sParValue = If(params(i), "")
        Else
          sParValue = ""
        End If
      End If
      ' Replace swaps every copy of the same token at once, not only the one found at s.
      msg = msg.Replace(msg.Substring(s, n - s + 1), sParValue)

      ' Scanning resumes at s because the text there has just changed; a <% with no closing > ends
      ' the loop and leaves the rest as it is.
      s = msg.IndexOf("<%", s)
    Loop

    Return msg
  End Function

End Class

Public Class Message
  Private _msgId As Integer
  Private _severity As Byte
  Private _message As String

End Class

Public Class Messages

End Class
