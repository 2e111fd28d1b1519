Imports System.Xml
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization.Formatters.Soap

Imports JalvaNex.ExceptionCus
Imports JalvaNex.Base

Namespace Serial

    ''' <summary>
    ''' Wraps XmlSerializer, BinaryFormatter and SoapFormatter for files, strings and byte arrays.
    ''' The XML file methods and SerializeString catch every exception and set IsError.
    ''' DeSerializeString, DeSerializeBinary, SerializeByte and DeSerializeByte let exceptions reach
    ''' the caller and leave IsError unchanged.
    ''' </summary>
    Public Class Serialize : Inherits JalvaNex.Base


        ''' <summary>
        ''' クラスをXMLファイルへ保存します。
        ''' </summary>
        Public Sub Serialize(ByVal pObj As Object, ByVal pXmlPath As String, Optional ByVal pEncoding As System.Text.Encoding = Nothing)

            ' XmlSerializerオブジェクトを作成
            Dim xmlSerializer As New System.Xml.Serialization.XmlSerializer(pObj.GetType)
            ' Declared outside the Try so the Catch can still close the writer when serialization
            ' fails after the file was opened.
            Dim sw As System.IO.StreamWriter = Nothing

            ' IsError is reset at the start of each call, so it only reflects the most recent call
            ' on this instance.
            Try

                Me.IsError = False

                Dim e As System.Text.Encoding = Nothing
                ' An omitted encoding falls back to Encoding.Default, the same fallback the
                ' DeSerialize overloads use, so a file written and read with no encoding argument
                ' round-trips.
                If pEncoding Is Nothing Then
                    e = System.Text.Encoding.Default
                Else
                    e = pEncoding
                End If

                ' 書き込むファイルを開く
                sw = New System.IO.StreamWriter(pXmlPath, False, e)
                ' シリアル化し、XMLファイルに保存する
                xmlSerializer.Serialize(sw, pObj)
                ' ファイルを閉じる
                sw.Close()


            Catch ex As Exception
                ' The caught exception is wrapped in MyException below and never rethrown, so
                ' IsError is the caller's only sign of failure.
                Me.IsError = True '230113
                ' Closing here releases the file handle even when Serialize threw partway through
                ' writing.
                If sw IsNot Nothing Then sw.Close()

                ' The wrapper is built only for its construction and is dropped on the next line;
                ' callers never receive it.
                Dim mExp As New MyException("", ex)
                mExp = Nothing

            End Try


            xmlSerializer = Nothing

        End Sub


        ''' <summary>
        ''' XMLファイルからクラスを復元(ジェネリック版)
        ''' </summary>
        Public Function DeSerialize(Of T)(ByVal pXmlPath As String, Optional ByVal pEncoding As System.Text.Encoding = Nothing) As T

            ' If the read fails, this default is what gets returned: Nothing for reference types,
            ' the zero value for value types.
            Dim retObj As T = Nothing

            ' XmlSerializerオブジェクトを作成します
            ' オブジェクトの型を指定します
            Dim xmlSerializer As New System.Xml.Serialization.XmlSerializer(GetType(T))

            Try

                Me.IsError = False

                Dim e As System.Text.Encoding
                If pEncoding Is Nothing Then
                    e = System.Text.Encoding.Default
                Else
                    e = pEncoding
                End If

                ' A missing file returns the default of T with IsError left False, while
                ' unreadable XML returns the same default with IsError True; only IsError tells
                ' the two apart.
                If System.IO.File.Exists(pXmlPath) = False Then
                    Return Nothing
                End If

                ' ファイルを開きます
                Using sr As New System.IO.StreamReader(pXmlPath, e)
                    ' XMLファイルから読み込み、逆シリアル化する
                    retObj = CType(xmlSerializer.Deserialize(sr), T)
                    '戻り値の設定
                    Return retObj
                End Using

            Catch ex As Exception
                ' The path is added to the exception's Data dictionary before wrapping, so the
                ' wrapped exception carries which file failed.
                ex.Data("pXmlPath") = pXmlPath
                Me.IsError = True '230113

                Dim mExp As New MyException("", ex)
                mExp = Nothing

            End Try

            ' Reached only after the Catch, because both successful paths return inside the Try.
            Return retObj

        End Function

        ''' <summary>
        ''' XMLファイルからクラスを復元(リフレクションOver版)
        ''' </summary>
        Public Function DeSerialize( _
            ByVal pAsmFullPath As String, _
            ByVal pClassFullName As String, _
            ByVal pXmlPath As String, _
            Optional ByVal pEncoding As System.Text.Encoding = Nothing _
        ) As Object


            ' Resolves the target type at run time from an assembly path and a full class name,
            ' for callers that cannot name the type at compile time.
            Try
                Me.IsError = False

                ' Assembly.LoadFrom throws if the path cannot be loaded; the Catch below records
                ' this through IsError.
                Dim ASM As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(pAsmFullPath)

                ' XmlSerializerオブジェクトを作成します
                ' オブジェクトの型を指定します
                Dim asmType As Type = ASM.GetType(pClassFullName)
                ' If ASM.GetType finds no such class it returns Nothing, and the XmlSerializer
                ' constructor then throws, so an unknown class name ends up in the Catch.
                Dim xmlSerializer As New System.Xml.Serialization.XmlSerializer(asmType)

                Dim e As System.Text.Encoding
                If pEncoding Is Nothing Then
                    e = System.Text.Encoding.Default
                Else
                    e = pEncoding
                End If

                ' The existence check comes after the assembly and type are resolved, so a bad
                ' assembly or class name sets IsError even when the XML file is also missing.
                If System.IO.File.Exists(pXmlPath) = False Then
                    Return Nothing
                End If

                ' ファイルを開きます
                Using sr As New System.IO.StreamReader(pXmlPath, e)
                    ' XMLファイルから読み込み、逆シリアル化する
                    Dim Ret As Object = xmlSerializer.Deserialize(sr)
                    Return Ret
                    ' ファイルを閉じる
                End Using


            Catch ex As Exception
                ' All three inputs are stored in the exception's Data so the wrapped exception
                ' shows which assembly, class and file were involved.
                ex.Data("pAsmFullPath") = pAsmFullPath
                ex.Data("pClassFullName") = pClassFullName
                ex.Data("pXmlPath") = pXmlPath

                Me.IsError = True '230113


                Dim mExp As New MyException("", ex)
                mExp = Nothing

            End Try
            ' Returned after a failure; a missing file returns Nothing earlier without setting
            ' IsError.
            Return Nothing
        End Function


        ''' <summary>
        ''' XMLファイルからクラスを復元(ジェネリック版2 空白・改行の維持を指定できる)
        ''' </summary>
        Public Function DeSerialize(Of T)(ByVal pXmlPath As String, ByVal p空白改行維持 As Boolean) As T


            ' On failure the method returns this default value.
            Dim retObj As T = Nothing

            ' XmlSerializerオブジェクトを作成します
            ' オブジェクトの型を指定します
            Dim xmlSerializer As New System.Xml.Serialization.XmlSerializer(GetType(T))

            ' Unlike the first generic overload, this one has no existence check, so a missing
            ' file throws in Load and sets IsError.
            Try

                Me.IsError = False


                ' Loading through XmlDocument allows whitespace handling to be chosen; the
                ' document reads its encoding from the file itself, so no encoding parameter is
                ' taken.
                Dim xml As New System.Xml.XmlDocument()
                ' With no resolver, DTDs and external references in the file are not fetched while
                ' loading.
                xml.XmlResolver = Nothing
                ' True keeps whitespace-only text, so string members keep their spaces and line
                ' breaks; False drops insignificant whitespace before deserializing.
                xml.PreserveWhitespace = p空白改行維持
                xml.Load(pXmlPath)

                ' XmlNodeReader feeds the already-parsed root element to XmlSerializer rather than
                ' re-reading the file.
                Using sr As New System.Xml.XmlNodeReader(xml.DocumentElement)
                    '逆シリアル化する
                    retObj = CType(xmlSerializer.Deserialize(sr), T)
                    Return retObj
                End Using


            Catch ex As Exception '190629 IOPermissionEx -> Exceptionへ VB2017対応

                ' The catch was widened to Exception so that every failure, not only I/O
                ' permission errors, sets IsError.
                Me.IsError = True '230113

                Dim mExp As New MyException("", ex)
                mExp = Nothing


            End Try

            Return retObj
        End Function


#Region "文字列化,構造体からシリアライズする関数"

        ''' <summary>
        ''' クラスまたは構造体をXML文字列にシリアライズする
        ''' </summary>
        Public Function SerializeString(ByVal pObj As Object) As String

            '文字列を出力するXmlSerializerオブジェクトを作成
            Dim xs As New System.Xml.Serialization.XmlSerializer(pObj.GetType)
            ' StringWriter reports UTF-16 as its encoding, so the XML declaration in the result
            ' names utf-16; DeSerializeString relies on this.
            Dim sb As New System.Text.StringBuilder()
            Dim sw As New System.IO.StringWriter(sb)
            'シリアル化し、XMLとして書き込む

            Try

                Me.IsError = False

                xs.Serialize(sw, pObj)

                ' The text is taken before the Finally closes the writer, so closing does not
                ' affect the returned string.
                Return sb.ToString()


            Catch ex As Exception

                Me.IsError = True

                Dim mExp As New MyException(Nothing, ex)
                mExp = Nothing


            Finally


                '閉じる
                sw.Close()

            End Try

            ' Reached only when Serialize threw; the result is Nothing and IsError is True.
            Return Nothing

        End Function

        ''' <summary>
        ''' SerializeStringした文字列を復元
        ''' </summary>
        Public Function DeSerializeString(Of T)(ByVal pStr As String) As T

            '文字列を読み込むXmlSerializerオブジェクトを作成
            Dim xs As New System.Xml.Serialization.XmlSerializer(GetType(T))
            '読み込む文字列
            Dim byt As Byte() = System.Text.Encoding.Unicode.GetBytes(pStr)
            ' Encoding.Unicode produces UTF-16 little-endian bytes, matching the utf-16
            ' declaration that SerializeString writes. This method has no Try, so malformed input
            ' throws to the caller.
            Dim ms As New System.IO.MemoryStream(byt)
            '逆シリアル化して読み込む
            Dim h As T

            ' The result is cast to T; if the XML root does not match T, XmlSerializer throws
            ' here.
            h = CType(xs.Deserialize(ms), T)


            '閉じる
            ms.Close()

            '表示
            Return h

        End Function


        ''' <summary>
        ''' バイナリからのオブジェクト復元
        ''' </summary>
        Public Function DeSerializeBinary(Of T)(ByVal path As String) As T

            ' FileMode.Open requires an existing file; there is no Try, so open and deserialize
            ' failures go to the caller.
            Dim FS As New System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Dim BF As New BinaryFormatter()
            '逆シリアル化して読み込む
            Dim obj As T = CType(BF.Deserialize(FS), T)
            '閉じる
            FS.Close()
            Return obj

        End Function


        ''' <summary>
        ''' バイナリ形式で、オブジェクトをシリアル化し、指定されたファイルに書き込む
        ''' オブジェクトには[Serializable]属性が指定されていなくてはならない
        ''' </summary>
        Public Sub SerializeBinary(ByVal obj As Object, ByVal path As String)

            ' IsError is neither reset nor set in this method.
            Try

                ' FileMode.Create replaces any existing file at the path.
                Dim FS As New System.IO.FileStream(path, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                Dim BF As New BinaryFormatter()
                'シリアル化し、書き込む
                BF.Serialize(FS, obj)
                '閉じる
                FS.Close()


            Catch exMe As MyException

                ' A MyException raised inside the Try ends the method silently, without being
                ' wrapped again.
                Return '230113

            Catch ex As Exception

                ' Any other exception is wrapped in MyException and then discarded, so the caller
                ' gets no signal of failure.
                Dim mExp As New MyException(Nothing, ex)
                mExp = Nothing

            Finally

            End Try

        End Sub

        ''' ********************************************************************************
        ''' <summary>
        ''' クラスデータをシリアル化してbyte[]を返す
        ''' </summary>
        ''' <param name="pClassData">任意のクラスデータ</param>
        ''' <returns>クラスデータをシリアル化したbyte[]を返す</returns>
        ''' ********************************************************************************
        Public Function SerializeByte(ByVal pClassData As Object) As Byte()

            ' SoapFormatter writes a SOAP XML envelope; DeSerializeByte reads bytes of that same
            ' format back.
            Dim sf As SoapFormatter = New SoapFormatter()
            Dim ret As Byte()
            Dim mst As IO.MemoryStream = New IO.MemoryStream()

            'シリアル化する
            sf.Serialize(mst, pClassData)

            ' ToArray copies the whole stream contents regardless of the current position.
            ret = mst.ToArray()

            mst.Close()

            '戻す
            Return ret
        End Function

        ''' ********************************************************************************
        ''' <summary>
        ''' シリアライズされたデータをクラスデータに逆変換する
        ''' </summary>
        ''' <typeparam name="T">変換するデータの型</typeparam>
        ''' <param name="pByteArray">シリアライズされたデータ</param>
        ''' <returns>指定されたクラスに変換されたデータ</returns>
        ''' ********************************************************************************
        Public Function DeSerializeByte(Of T)(ByVal pByteArray As Byte()) As T
            ' Reverses SerializeByte; the bytes must hold SoapFormatter output, and the result is
            ' cast to T.
            Dim sf As SoapFormatter = New SoapFormatter()
            Dim ret As T
            ' The stream wraps the caller's array directly, and the formatter reads from position
            ' 0.
            Dim mst As IO.MemoryStream = New IO.MemoryStream(pByteArray)

            'デシリアライズする
            ret = CType(sf.Deserialize(mst), T)

            mst.Close()

            '戻す
            Return ret

        End Function

#End Region




    End Class

End Namespace
