' Encrypts and decrypts strings and byte arrays with AES using a 256-bit key, in the provider's
' default cipher mode and padding. The key is read from the project resources and fitted to 32
' bytes by ResizeKey. Each encryption makes a fresh 16-byte IV and puts it in front of the
' ciphertext, and decryption takes the first 16 bytes back off as the IV, so both directions
' depend on this layout. The string overloads wrap the byte overloads: text goes through the
' KsFunction from the constructor argument, and the result travels as Base64.
Imports FendeLin.Grid.Infrastructure

Public Class ClassCrypt

    Private key As Byte()

    Private CkgKsFunc As KsFunction

    Public Sub New(ckg As RaltaLia)

        ' The KsFunction is kept only for the string overloads' text and byte conversions, and the
        ' key is read once for each instance.
        CkgKsFunc = ckg.KsFunction
        key = My.Resources.key

    End Sub

    Public Function Decrypt(value As String) As String
        Try
            ' Any exception from bad Base64, input shorter than 16 bytes or the conversion is
            ' caught below and turned into String.Empty, so an empty result is the only sign of
            ' failure.
            Dim cryptBytes As Byte() = Convert.FromBase64String(value)
            Dim plainBytes As Byte() = Decrypt(cryptBytes)
            '文字列にして返す
            Return CkgKsFunc.FromBytes(plainBytes)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' 暗号を解読する
    ''' </summary>
    ''' <param name="cryptBytes">解読するバイト配列</param>
    ''' <returns>解読されたバイト配列</returns>
    Public Function Decrypt(ByVal cryptBytes As Byte()) As Byte()
        '初期化ベクタを取得
        Dim iv As Byte() = Me.SubBytes(cryptBytes, 0, 16)

        '暗号化されたデータを取得
        Dim bodyBytes(cryptBytes.Length - 16 - 1) As Byte
        ' Input must hold at least 16 bytes, or SubBytes throws before this point; for example, 48
        ' input bytes give a 16-byte IV and a 32-byte body.
        Array.Copy(cryptBytes, 16, bodyBytes, 0, cryptBytes.Length - 16)

        'AES暗号化オブジェクトの作成
        Using new_algorithm = New System.Security.Cryptography.AesCryptoServiceProvider() With {
         .KeySize = 256,
         .Key = ResizeKey(Me.key, 32),
         .IV = iv
        }

        '解読用オブジェクトの作成
        Using decryptor As System.Security.Cryptography.ICryptoTransform =
         new_algorithm.CreateDecryptor()

        ' A wrong key or a damaged body normally fails the padding check in TransformFinalBlock;
        ' that failure becomes an empty array instead of an exception.
        Try
            '復号化されたデータを取得
            Return decryptor.TransformFinalBlock(
             bodyBytes, 0, bodyBytes.Length)
        Catch
            Return New Byte() {}
        End Try
        End Using
        End Using
    End Function

    Public Function Encrypt(value As String) As String
        Try
            ' Mirrors the string Decrypt: the text becomes bytes through CkgKsFunc, then the
            ' IV-prefixed result is Base64-encoded so it can be stored as text.
            Dim plainBytes As Byte() = CkgKsFunc.ToByte(value)
            Return Convert.ToBase64String(Encrypt(plainBytes))
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' バイト配列を暗号化する
    ''' </summary>
    ''' <param name="plainBytes">暗号化するバイト配列</param>
    ''' <returns>暗号化されたバイト配列</returns>
    Public Function Encrypt(ByVal plainBytes As Byte()) As Byte()
        ' AES暗号化オブジェクトの作成
        Using new_algorithm = New System.Security.Cryptography.AesCryptoServiceProvider()
        ' A 128-bit block gives the 16-byte IV that Decrypt expects when it slices off the first
        ' 16 bytes.
        new_algorithm.BlockSize = 128
        new_algorithm.KeySize = 256
        new_algorithm.Key = ResizeKey(Me.key, 32)
        ' A new random IV on every call makes the same plaintext encrypt to different output; the
        ' IV is not secret and travels in front of the ciphertext.
        new_algorithm.GenerateIV() '初期化ベクタを作成する

        ' 暗号化オブジェクトの作成
        Using encryptor As System.Security.Cryptography.ICryptoTransform =
         new_algorithm.CreateEncryptor()

        Try
            ' Padding rounds the output up to a whole number of 16-byte blocks, so 20 plain bytes
            ' give 32 cipher bytes and a 48-byte result once the IV is added.
            Dim cryptBytes = encryptor.TransformFinalBlock(
             plainBytes, 0, plainBytes.Length)

            ' 初期化ベクタを先頭に付加する
            Return Me.ConcatBytes(new_algorithm.IV, cryptBytes)
        Catch
            Return New Byte() {}
        End Try
        End Using
        End Using
    End Function

    ''' <summary>
    ''' パスワードの長さを調節する
    ''' </summary>
    ''' <param name="key">調節するパスワード</param>
    ''' <param name="newSize">新しい長さ</param>
    ''' <returns>調節されたパスワード</returns>
    ''' <remarks>サイズを小さくする場合、上位newSizeバイトを使用する</remarks>
    Private Function ResizeKey(ByVal key As Byte(), ByVal newSize As Integer) As Byte()
        ' A shorter key is copied into a zero-filled array, so a 20-byte key gets 12 trailing zero
        ' bytes, while a longer key keeps only its first newSize bytes; a key of equal length is
        ' returned as the same array.
        Dim new_key = New Byte(newSize - 1) {}

        If (key.Length < newSize) Then
            'サイズを大きくする場合
            Dim i As Integer
            For i = 0 To key.Length - 1
                new_key(i) = key(i)
            Next

            Return new_key
        ElseIf (key.Length > newSize) Then
            'サイズを小さくする場合
            Dim i As Integer
            For i = 0 To newSize - 1
                new_key(i) = key(i)
            Next

            Return new_key
        End If

        '同じ場合
        Return key
    End Function

    ''' <summary>
    ''' byte配列を結合する
    ''' </summary>
    ''' <param name="byte1">結合されるbyte配列</param>
    ''' <param name="byte2">結合されるbyte配列</param>
    ''' <returns>結合されたbyte配列</returns>
    Private Function ConcatBytes(ByVal byte1 As Byte(),
     ByVal byte2 As Byte()) As Byte()

        Dim new_byte = New List(Of Byte)(byte1.Length + byte2.Length)

        new_byte.AddRange(byte1)
        new_byte.AddRange(byte2)

        Return new_byte.ToArray
    End Function

    ''' <summary>
    ''' byte配列の一部を取得する
    ''' </summary>
    Private Function SubBytes(ByVal value As Byte(),
   ByVal startIndex As Integer,
   ByVal length As Integer) As Byte()

        ' GetRange throws when startIndex plus length goes past the end of value, which is how
        ' input shorter than 16 bytes fails in Decrypt.
        Dim new_byte = New List(Of Byte)(value.Length)

        new_byte.AddRange(value)

        Return new_byte.GetRange(startIndex, length).ToArray
    End Function

End Class
