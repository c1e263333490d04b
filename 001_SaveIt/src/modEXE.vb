Imports System.Security.Cryptography

''' <summary>
''' The protected file: the program part of the EXE, then the block that EncryptExe appends (salt,
''' password check, IV, the header encrypted with AES, a SHA-256 of all that), then the block's
''' length as 4 bytes and the marker.
''' </summary>
Module modEXE

    Public Enum eeErrors
        noError = 0
        cannotReadExe = 1
        noDataAdded = 2
        otherError = 3
        wrongHeader = 4
        wrongPassword = 5
    End Enum

    Public Structure ee
        Public Header As String
        Public ErrorCode As eeErrors
    End Structure

    Public SRULength As Long

    Private Const Marker As String = "SAVEITDATA"
    Private Const SaltLength As Integer = 16, CheckLength As Integer = 32, IVLength As Integer = 16, HashLength As Integer = 32

    Public Sub Init()
        Try
            Dim Bytes() As Byte = IO.File.ReadAllBytes(Application.ExecutablePath)
            SRULength = Bytes.Length - Math.Max(DataLength(Bytes), 0)
        Catch
            SRULength = 0
        End Try
    End Sub

    ''' <summary>
    ''' The length of the appended block with its length and marker; 0 when nothing is appended,
    ''' -1 when the length does not fit the file.
    ''' </summary>
    Private Function DataLength(ByVal Bytes() As Byte) As Integer
        Dim Tail As Integer = Marker.Length + 4
        If Bytes.Length < Tail OrElse Text.Encoding.ASCII.GetString(Bytes, Bytes.Length - Marker.Length, Marker.Length) <> Marker Then Return 0
        Dim BlockLength As Integer = BitConverter.ToInt32(Bytes, Bytes.Length - Tail)
        If BlockLength < SaltLength + CheckLength + IVLength + HashLength OrElse BlockLength > Bytes.Length - Tail Then Return -1
        Return BlockLength + Tail
    End Function

    ''' <summary>The password check, then the AES key, derived from the password and salt.</summary>
    Private Function DeriveKeys(ByVal Password As String, ByVal Salt() As Byte) As Byte()
        Return New Rfc2898DeriveBytes(Password, Salt, 10000).GetBytes(CheckLength + 32)
    End Function

    ''' <summary>
    ''' With Encrypt, appends Header encrypted with Password to EXEFile in place of any data it
    ''' holds. Without, reads the header back.
    ''' </summary>
    Public Function EncryptExe(ByVal Password As String, ByVal EXEFile As String, ByVal Header As String, ByVal Encrypt As Boolean) As ee
        Dim Result As ee
        Dim Bytes() As Byte

        Try
            Bytes = IO.File.ReadAllBytes(EXEFile)
        Catch
            Result.ErrorCode = eeErrors.cannotReadExe
            Return Result
        End Try

        Try
            Dim Length As Integer = DataLength(Bytes)
            Dim Keys() As Byte
            Dim AesAlg As Aes = Aes.Create()

            If Encrypt Then
                Dim Salt(SaltLength - 1) As Byte
                Dim IV(IVLength - 1) As Byte
                RandomNumberGenerator.Create().GetBytes(Salt)
                RandomNumberGenerator.Create().GetBytes(IV)
                Keys = DeriveKeys(Password, Salt)
                Dim Plain() As Byte = Text.Encoding.UTF8.GetBytes(Header)
                Dim Cipher() As Byte = AesAlg.CreateEncryptor(Keys.Skip(CheckLength).ToArray, IV).TransformFinalBlock(Plain, 0, Plain.Length)

                Dim Block() As Byte = Salt.Concat(Keys.Take(CheckLength)).Concat(IV).Concat(Cipher).ToArray
                Block = Block.Concat(SHA256.Create().ComputeHash(Block)).ToArray
                IO.File.WriteAllBytes(EXEFile, Bytes.Take(Bytes.Length - Math.Max(Length, 0)).Concat(Block) _
                    .Concat(BitConverter.GetBytes(Block.Length)).Concat(Text.Encoding.ASCII.GetBytes(Marker)).ToArray)
                Result.Header = Header
            Else
                If Length <= 0 Then
                    Result.ErrorCode = If(Length = 0, eeErrors.noDataAdded, eeErrors.wrongHeader)
                    Return Result
                End If
                Dim Block() As Byte = Bytes.Skip(Bytes.Length - Length).Take(Length - Marker.Length - 4).ToArray
                Dim Data() As Byte = Block.Take(Block.Length - HashLength).ToArray
                If Not SHA256.Create().ComputeHash(Data).SequenceEqual(Block.Skip(Data.Length)) Then
                    Result.ErrorCode = eeErrors.wrongHeader
                    Return Result
                End If

                Keys = DeriveKeys(Password, Data.Take(SaltLength).ToArray)
                If Not Keys.Take(CheckLength).SequenceEqual(Data.Skip(SaltLength).Take(CheckLength)) Then
                    Result.ErrorCode = eeErrors.wrongPassword
                    Return Result
                End If
                Dim IV() As Byte = Data.Skip(SaltLength + CheckLength).Take(IVLength).ToArray
                Dim Cipher() As Byte = Data.Skip(SaltLength + CheckLength + IVLength).ToArray
                Result.Header = Text.Encoding.UTF8.GetString(AesAlg.CreateDecryptor(Keys.Skip(CheckLength).ToArray, IV).TransformFinalBlock(Cipher, 0, Cipher.Length))
            End If
        Catch
            Result.ErrorCode = eeErrors.otherError
        End Try

        Return Result
    End Function

End Module
