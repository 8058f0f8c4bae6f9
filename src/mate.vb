'numere in litere, fara diacritice
Public Module mate
    Private u() As String = Split("zero unu doi trei patru cinci sase sapte opt noua zece unsprezece doisprezece treisprezece paisprezece cincisprezece saisprezece saptesprezece optsprezece nouasprezece")
    ''' <summary>
    ''' Indexed by the tens digit; entries 0 and 1 are placeholders, since s2 answers every n below
    ''' 20 from u.
    ''' </summary>
    Private z() As String = Split("- - douazeci treizeci patruzeci cincizeci saizeci saptezeci optzeci nouazeci")
    ''' <summary>
    ''' Singular and plural pairs for 10^12, 10^9, 10^6 and 10^3, read by s13 at 2k and 2k+1.
    ''' </summary>
    Private ordin() As String = Split("bilion bilioane miliard miliarde milion milioane mie mii")

    'numar de la 0 la 99
    Public Function s2(ByVal n As Long) As String
        If n < 20 Then Return u(n)
        s2 = z(n \ 10)
        If n Mod 10 > 0 Then s2 &= " si " & u(n Mod 10)
    End Function

    'numar de la 0 la 999; la feminin doi devine doua
    Private Function s3(ByVal n As Long, ByVal feminin As Boolean) As String
        Dim t As String = ""
        If n >= 200 Then
            t = Replace(u(n \ 100), "doi", "doua") & " sute "
        ElseIf n >= 100 Then
            t = "o suta "
        End If
        ' Whole hundreds skip the tens part, but n = 0 gives "zero".
        If n Mod 100 > 0 Or n = 0 Then t &= s2(n Mod 100)
        If feminin Then t = Replace(t, "doi", "doua")
        Return Trim(t)
    End Function

    'numar intreg de pana la 13 cifre
    Public Function s13(ByVal n As Long) As String
        Dim t As String = ""
        For k As Integer = 0 To 3
            Dim p As Long = 10 ^ (12 - 3 * k)
            Dim c As Long = n \ p
            n = n Mod p
            If c = 1 Then
                t &= If(k = 3, "o ", "un ") & ordin(2 * k) & " "
            ElseIf c > 1 Then
                ' "de" precedes the order when the last two digits are 0 or at least 20: 20000
                ' gives "douazeci de mii", while 12000 gives "douasprezece mii".
                t &= s3(c, True) & If(c Mod 100 = 0 Or c Mod 100 >= 20, " de ", " ") & ordin(2 * k + 1) & " "
            End If
        Next
        If n > 0 Or t = "" Then t &= s3(n, False)
        Return Trim(t)
    End Function
End Module
