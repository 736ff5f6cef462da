' Stand-in for the Chilkat .NET library: licence unlock (always refused), SMTP settings holder, RSA public-key PEM loading and public-key decryption.
Imports System.Numerics
Imports System.Text
Imports System.Xml

Namespace Chilkat

    ''' <summary>Licence unlock; the stand-in never unlocks.</summary>
    Public NotInheritable Class [Global]
        Public Function UnlockBundle(code As String) As Boolean
            ' Every code is refused here, unlike Chilkat, whose UnlockBundle returns True for an
            ' accepted unlock code, so any path that depends on unlocking sees failure.
            Return False
        End Function
    End Class

    ''' <summary>Holds SMTP settings only.</summary>
    Public NotInheritable Class MailMan
        ''' <summary>
        ''' Only the SMTP settings are kept; this stub has none of Chilkat's MailMan methods for
        ''' sending mail.
        ''' </summary>
        Public Property SmtpHost As String = ""
        Public Property SmtpPort As Integer = 25
        Public Property SmtpAuthMethod As String = ""
        Public Property StartTLS As Boolean
        Public Property SmtpSsl As Boolean
        Public Property SmtpUsername As String = ""
        Public Property SmtpPassword As String = ""
    End Class

    ''' <summary>RSA public key loaded from an OpenSSL PEM.</summary>
    Public NotInheritable Class PublicKey
        Implements IDisposable

        Private _modulus As Byte()
        Private _exponent As Byte()

        Public Function LoadOpenSslPem(pem As String) As Boolean
            _modulus = Nothing : _exponent = Nothing
            ' Only RSA public keys in PKCS#1 or SubjectPublicKeyInfo PEM form load here; Chilkat's
            ' PublicKey also loads other key types and formats, for which this returns False.
            If String.IsNullOrEmpty(pem) Then Return False
            Dim spki = pem.Contains("-----BEGIN PUBLIC KEY-----")
            If Not spki AndAlso Not pem.Contains("-----BEGIN RSA PUBLIC KEY-----") Then Return False
            Try
                Dim body = New StringBuilder()
                For Each line In pem.Split(ControlChars.Lf)
                    Dim t = line.Trim()
                    If t.Length > 0 AndAlso Not t.StartsWith("-----") Then body.Append(t)
                Next
                Dim r As New DerReader(Convert.FromBase64String(body.ToString()))
                If spki Then
                    Dim outer = New DerReader(r.Read(&H30))
                    Dim alg = New DerReader(outer.Read(&H30))
                    Dim oid = alg.Read(&H6)
                    If BitConverter.ToString(oid) <> "2A-86-48-86-F7-0D-01-01-01" Then Return False
                    If alg.HasMore Then alg.Read(&H5)
                    Dim bits = outer.Read(&H3)
                    If bits.Length < 2 OrElse bits(0) <> 0 Then Return False
                    r = New DerReader(bits.Skip(1).ToArray())
                End If
                Dim key = New DerReader(r.Read(&H30))
                Dim n = StripZeros(key.Read(&H2)), e = StripZeros(key.Read(&H2))
                If n.Length = 0 OrElse e.Length = 0 Then Return False
                _modulus = n : _exponent = e
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function GetXml() As String
            If _modulus Is Nothing Then Return ""
            Return "<RSAPublicKey><Modulus>" & Convert.ToBase64String(_modulus) & "</Modulus><Exponent>" &
                Convert.ToBase64String(_exponent) & "</Exponent></RSAPublicKey>"
        End Function

        Private Shared Function StripZeros(b As Byte()) As Byte()
            Dim i = 0
            While i < b.Length AndAlso b(i) = 0 : i += 1 : End While
            Return b.Skip(i).ToArray()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Minimal DER reader: reads one element of an expected tag and returns its content.</summary>
    Friend NotInheritable Class DerReader
        Private ReadOnly _data As Byte()
        Private _pos As Integer

        Public Sub New(data As Byte())
            _data = data
        End Sub

        Public ReadOnly Property HasMore As Boolean
            Get
                Return _pos < _data.Length
            End Get
        End Property

        Public Function Read(tag As Byte) As Byte()
            If _data(_pos) <> tag Then Throw New FormatException("Unexpected DER tag")
            _pos += 1
            Dim len As Integer = _data(_pos)
            _pos += 1
            If len > &H80 Then
                Dim count = len And &H7F
                If count > 4 Then Throw New FormatException("DER length too long")
                len = 0
                For i = 1 To count
                    len = (len << 8) Or _data(_pos)
                    _pos += 1
                Next
            ElseIf len = &H80 Then
                Throw New FormatException("Indefinite length")
            End If
            If len < 0 OrElse _pos + len > _data.Length Then Throw New FormatException("DER overrun")
            Dim result(len - 1) As Byte
            Array.Copy(_data, _pos, result, 0, len)
            _pos += len
            Return result
        End Function
    End Class

    ''' <summary>RSA decryption with an imported public key.</summary>
    Public NotInheritable Class Rsa
        Implements IDisposable

        Private _modulus As Byte()
        Private _exponent As Byte()

        Public Property EncodingMode As String = "base64"

        Public Function ImportPublicKey(xml As String) As Boolean
            Try
                Dim doc As New XmlDocument()
                doc.LoadXml(xml)
                Dim n = doc.SelectSingleNode("/RSAPublicKey/Modulus"), e = doc.SelectSingleNode("/RSAPublicKey/Exponent")
                If n Is Nothing OrElse e Is Nothing Then Return False
                Dim nb = Convert.FromBase64String(n.InnerText.Trim()), eb = Convert.FromBase64String(e.InnerText.Trim())
                If nb.Length = 0 OrElse eb.Length = 0 Then Return False
                _modulus = nb : _exponent = eb
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>Decrypts with the public key (usePrivateKey False); returns Nothing on any failure.</summary>
        Public Function DecryptStringENC(encoded As String, usePrivateKey As Boolean) As String
            ' A private-key request gives Nothing here, whereas Chilkat's Rsa decrypts with a
            ' private key when one has been imported and usePrivateKey is True.
            If usePrivateKey OrElse _modulus Is Nothing OrElse encoded Is Nothing Then Return Nothing
            Try
                Dim c As Byte()
                ' Only the hex and base64 encoding modes are understood; any other mode that
                ' Chilkat accepts gives Nothing.
                Select Case If(EncodingMode, "").Trim().ToLowerInvariant()
                    Case "hex"
                        Dim s = encoded.Trim()
                        If s.Length Mod 2 <> 0 Then Return Nothing
                        c = Enumerable.Range(0, s.Length \ 2).Select(Function(j) Convert.ToByte(s.Substring(j * 2, 2), 16)).ToArray()
                    Case "base64"
                        c = Convert.FromBase64String(encoded.Trim())
                    Case Else
                        Return Nothing
                End Select
                Dim k = _modulus.Length
                Dim n = ToBig(_modulus)
                Dim ci = ToBig(c)
                If c.Length = 0 OrElse ci >= n Then Return Nothing
                Dim m = BigInteger.ModPow(ci, ToBig(_exponent), n).ToByteArray().Reverse().SkipWhile(Function(b) b = 0).ToArray()
                If m.Length > k Then Return Nothing
                Dim block(k - 1) As Byte
                Array.Copy(m, 0, block, k - m.Length, m.Length)
                If block(0) <> 0 OrElse (block(1) <> 1 AndAlso block(1) <> 2) Then Return Nothing
                Dim i = 2
                While i < k AndAlso block(i) <> 0
                    If block(1) = 1 AndAlso block(i) <> &HFF Then Return Nothing
                    i += 1
                End While
                If i >= k OrElse i < 10 Then Return Nothing
                Return Encoding.UTF8.GetString(block, i + 1, k - i - 1)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>Big-endian unsigned bytes to a non-negative BigInteger.</summary>
        Private Shared Function ToBig(bigEndian As Byte()) As BigInteger
            Return New BigInteger(bigEndian.Reverse().Concat({CByte(0)}).ToArray())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
