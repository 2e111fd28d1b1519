Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Turns strings into Base64 DES ciphertext and back. The DES key and IV are both derived from one
''' key string, so a string decrypts only with the key string that encrypted it.
''' </summary>
Public Class Encrpt
    'キーを指定して文字列を暗号化する
    '
    '文字列を暗号化する
    'ただし、セキュリティの関係で、変なキーを指定しないこと
    'passwordは適当に推測できるものや短いものはダメ！' key = "password"; とか key = "1111"; とか
    ' まんま辞書にあるとかダメ。推測しやすいので無理やり英数記号入れて、ちょっと長くしたうえで意味不明にする
    ' それ以上にパスワードは暗号化して「直接」ソースに記載しないこと！！！バレバレ  クラス作ってパスワードみたいなの分けたり。違うところで渡さないとだめみたいにしとく
    '暗号化する
    'ただし、セキュリティの関係で、変なキーを指定しないこと
    'passwordは適当に推測できるものや短いものはダメ！' key = "password"; とか key = "1111"; とか
    ' まんま辞書にあるとかダメ。推測しやすいので無理やり英数記号入れて、ちょっと長くしたうえで意味不明にする
    ' それ以上にパスワードは暗号化して「直接」ソースに記載しないこと！！！ ファイルから読み込めばOK。例えばパスワードをAPPDataとかに隠すとか

    ''' <summary>
    '''  文字列を暗号化する。（DES暗号化アルゴリズムを利用）
    ''' </summary>
    ''' <param name="str">暗号化する文字列</param>
    ''' <param name="key">暗号化、および、復号化に使うキー</param>
    ''' <returns>文字列を暗号化したものを返す</returns>
    Public Shared Function EncryptString(ByVal str As String, ByVal key As String) As String
        ' The text is encoded as UTF-8, and DecryptString reads the result back as UTF-8 to
        ' restore the same text.
        Dim src As Byte() = System.Text.Encoding.UTF8.GetBytes(str)

        'DESCryptoServiceProviderオブジェクトの作成
        Dim des As New System.Security.Cryptography.DESCryptoServiceProvider()

        'Byte型配列に変換する
        Dim bKey As Byte() = System.Text.Encoding.UTF8.GetBytes(key)

        '共有キーと初期化ベクタを決定
        des.Key = ResizeBytesArray(bKey, des.Key.Length)
        ' Key and IV go through the same resizing of the same bytes, so with DES's 8-byte key and
        ' IV they get identical contents. DecryptString repeats this exact derivation, so any
        ' change here must be made there too, or existing ciphertext can no longer be decrypted.
        des.IV = ResizeBytesArray(bKey, des.IV.Length)

        '暗号化
        Dim encrypted As Byte()
        Dim ms As New System.IO.MemoryStream()
        'DES暗号化オブジェクトの作成
        Dim encStream As New System.Security.Cryptography.CryptoStream( _
            ms, _
            des.CreateEncryptor(), _
            System.Security.Cryptography.CryptoStreamMode.Write)

        '書き込む
        encStream.Write(src, 0, src.Length)
        ' FlushFinalBlock pads and writes the last block. Without it, ms would be missing the
        ' final block and decryption would fail.
        encStream.FlushFinalBlock()

        ' The ciphertext is taken after the final flush and before the streams are closed.
        encrypted = ms.ToArray()

        '閉じる
        encStream.Close()
        ms.Close()

        'バイト型配列を文字列に変換して返す
        Return Convert.ToBase64String(encrypted)
    End Function

    ''' <summary>
    '''  暗号化された文字列を復号化する。（DES暗号化アルゴリズムを利用）
    ''' </summary>
    ''' <param name="str">復号化する文字列</param>
    ''' <param name="key">暗号化、および、復号化に使うキー</param>
    ''' <returns>復号化した文字列を返す</returns>
    Public Shared Function DecryptString(ByVal str As String, ByVal key As String) As String
        'DESCryptoServiceProviderオブジェクトの作成
        Dim des As New System.Security.Cryptography.DESCryptoServiceProvider()

        'Byte型配列に変換する
        Dim bKey As Byte() = System.Text.Encoding.UTF8.GetBytes(key)

        '共有キーと初期化ベクタを決定
        des.Key = ResizeBytesArray(bKey, des.Key.Length)
        des.IV = ResizeBytesArray(bKey, des.IV.Length)

        ' Input that is not valid Base64 throws FormatException here, before any decryption.
        Dim bin As Byte() = System.Convert.FromBase64String(str)

        '復号化
        Dim ms As New System.IO.MemoryStream(bin)
        'DES復号化オブジェクトの作成
        Dim decStream As New System.Security.Cryptography.CryptoStream( _
            ms, _
            des.CreateDecryptor(), _
            System.Security.Cryptography.CryptoStreamMode.Read)

        '読み込む
        Dim decrypted As String
        Dim sr As New System.IO.StreamReader(decStream, System.Text.Encoding.UTF8)
        decrypted = sr.ReadToEnd()

        '閉じる
        sr.Close()
        ' Close the reader first, then the decryptor, then the underlying memory stream: outermost
        ' to innermost.
        decStream.Close()
        ms.Close()

        '文字列を返す
        Return decrypted
    End Function

    ''' <summary>
    '''  Byte型配列に指定した数（Size）の要素数を設定し、バイト配列の長さを変更する。
    ''' </summary>
    ''' <param name="bytes">リサイズするバイト配列</param>
    ''' <param name="newSize">リサイズ後の要素数</param>
    ''' <returns>リサイズ後のバイト配列</returns>
    Private Shared Function ResizeBytesArray(ByVal bytes As Byte(), ByVal newSize As Integer) As Byte()
        ' The new array starts as all zeros. A key no longer than newSize is copied in, and the
        ' rest stays zero: a 3-byte key sized to 8 gives k0 k1 k2 followed by five zero bytes. A
        ' longer key is folded, so byte i is XORed into position i mod newSize: 10 bytes into 8
        ' gives b0^b8 and b1^b9 at positions 0 and 1, and b2 to b7 unchanged.
        Dim newBytes As Byte() = New Byte(newSize - 1) {}
        If bytes.Length <= newSize Then
            For i As Integer = 0 To bytes.Length - 1
                newBytes(i) = bytes(i)
            Next
        Else
            Dim index As Integer = 0
            For i As Integer = 0 To bytes.Length - 1
                'Key の長さに収まりきらない場合、XOR を取ることで対応する。
                newBytes(index) = CType(newBytes(index) Xor bytes(i), Byte)
                index += 1
                If index >= newBytes.Length Then
                    index = 0
                End If
            Next
        End If
        ' The result always has exactly newSize elements, whatever the input length.
        Return newBytes
    End Function
End Class
