''' <summary>
''' 文字列操作の共通処理。StringCus の基底クラス。
''' </summary>
Public Class MyString

#Region " 変換 "
    ''' <summary>
    ''' Nothing / DBNull は ""、それ以外は ToString を返す。
    ''' </summary>
    Public Function Nk(ByVal pObj As Object) As String
        ' The DBNull test lets values read straight from a DataRow come out as "".
        If pObj Is Nothing OrElse TypeOf pObj Is DBNull Then Return ""
        Return pObj.ToString
    End Function
#End Region

#Region " 行単位 "
    ''' <summary>
    ''' CRLF で区切った行の配列を返す。
    ''' </summary>
    Public Function GetStringArray(ByVal pText As String) As String()
        ' Only CRLF splits lines, so a lone LF stays inside a line. Nothing gives a single empty
        ' line.
        Return Me.Nk(pText).Split(New String() {vbCrLf}, StringSplitOptions.None)
    End Function

    ''' <summary>
    ''' 行を順に返す。pSkipEmpty が True なら空行を飛ばす。
    ''' </summary>
    Public Function GetStringEnumerator(ByVal pText As String, ByVal pSkipEmpty As Boolean) As IEnumerator
        Dim _Lines As String() = Me.GetStringArray(pText)
        ' Only exact "" lines are dropped; a line of spaces is kept.
        If pSkipEmpty Then _Lines = Array.FindAll(_Lines, Function(pLine) pLine <> "")
        Return _Lines.GetEnumerator
    End Function
#End Region

#Region " 検索 "
    ''' <summary>
    ''' 最初の pStartTag と、その後の最初の pEndTag で囲まれた文字列。どちらかが無ければ ""。
    ''' </summary>
    Public Function GetWord_LeftFind(ByVal pText As String, ByVal pStartTag As String, ByVal pEndTag As String, ByVal pIncludeTags As Boolean) As String
        Dim _Start As Integer = Me.Nk(pText).IndexOf(pStartTag)
        If _Start < 0 Then Return ""
        ' The end tag is searched only after the start tag, so the tags cannot overlap: "a[x]b[y]"
        ' with "[" and "]" gives "x".
        Dim _End As Integer = pText.IndexOf(pEndTag, _Start + pStartTag.Length)
        Return Me.CutWord(pText, pStartTag, pEndTag, _Start, _End, pIncludeTags)
    End Function

    ''' <summary>
    ''' 最後の pEndTag と、その前の最後の pStartTag で囲まれた文字列。どちらかが無ければ ""。
    ''' </summary>
    Public Function GetWord_RigthFind(ByVal pText As String, ByVal pStartTag As String, ByVal pEndTag As String, ByVal pIncludeTags As Boolean) As String
        Dim _End As Integer = Me.Nk(pText).LastIndexOf(pEndTag)
        ' An end tag at index 0 leaves no room for a start tag before it. Otherwise the backward
        ' search from _End - 1 finds the nearest start tag, so "a[x]b[y]" gives "y".
        If _End < 1 Then Return ""
        Dim _Start As Integer = pText.LastIndexOf(pStartTag, _End - 1)
        Return Me.CutWord(pText, pStartTag, pEndTag, _Start, _End, pIncludeTags)
    End Function

    Private Function CutWord(ByVal pText As String, ByVal pStartTag As String, ByVal pEndTag As String, ByVal pStart As Integer, ByVal pEnd As Integer, ByVal pIncludeTags As Boolean) As String
        If pStart < 0 OrElse pEnd < 0 Then Return ""
        ' For "a[x]b", the tags included give Substring(1, 3) = "[x]", and without them
        ' Substring(2, 3 - 1 - 1) = "x".
        If pIncludeTags Then Return pText.Substring(pStart, pEnd + pEndTag.Length - pStart)
        Return pText.Substring(pStart + pStartTag.Length, pEnd - pStart - pStartTag.Length)
    End Function
#End Region

#Region " 配列 "
    ''' <summary>
    ''' pArray の中で pFind と等しい要素の数。
    ''' </summary>
    Public Function FindArraiCount(ByVal pArray As String(), ByVal pFind As String) As Integer
        If pArray Is Nothing Then Return 0
        ' VB's string = treats Nothing as equal to "", so Nothing elements count when pFind is "".
        Return Array.FindAll(pArray, Function(pItem) pItem = pFind).Length
    End Function

    ''' <summary>
    ''' 各要素の前後の空白を除いた配列。
    ''' </summary>
    Public Function GetArrayAllStringTrim(ByVal pArray As String()) As String()
        ' Nk turns Nothing elements into "" so Trim cannot throw. The array itself must not be
        ' Nothing, or ConvertAll throws.
        Return Array.ConvertAll(pArray, Function(pItem) Me.Nk(pItem).Trim)
    End Function
#End Region

End Class
