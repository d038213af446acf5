''' <summary>
''' Fills &lt;&lt;key&gt;&gt; placeholders in a text. Each Format overload replaces every occurrence
''' of "&lt;&lt;" &amp; Key &amp; "&gt;&gt;" with the pair's Value, or with the fixed "(neuvedeno)"
''' text when Value is Nothing. Pairs with a Nothing key are skipped, as are a Nothing array and a
''' Nothing single pair. Replacements run in array order, so "&lt;&lt;a&gt;&gt;" with pairs (a,
''' "&lt;&lt;b&gt;&gt;") and (b, "x") gives "x".
''' </summary>
Public Class Texts

    Public Class KeyPair

        Public Sub New(key As String, value As String)
            Me.Key = key
            Me.Value = value
        End Sub

        Public Property Key As String
        Public Property Value As String
    End Class

    Public Shared Function Format(text As String, replacements As KeyPair()) As String

        Dim result As String = text

        If replacements IsNot Nothing Then
            For Each r As KeyPair In replacements
                If r.Key IsNot Nothing Then
                    result = result.Replace( _
                        "<<" & r.Key & ">>", If(r.Value IsNot Nothing, r.Value, "(neuvedeno)"))
                End If
            Next
        End If

        Return result
    End Function

    Public Shared Function Format(text As String, replacement As KeyPair) As String

        Dim result As String = text

        If replacement IsNot Nothing Then
            If replacement.Key IsNot Nothing Then
                result = result.Replace( _
                    "<<" & replacement.Key & ">>", If(replacement.Value IsNot Nothing, replacement.Value, "(neuvedeno)"))
            End If
        End If

        Return result
    End Function
End Class
