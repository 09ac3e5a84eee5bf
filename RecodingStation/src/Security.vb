Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' Every function encodes its input as UTF-8, hashes the bytes and returns the digest as Base64, so
''' equal inputs always give equal strings. A Nothing input or salt makes Encoding.UTF8.GetBytes
''' throw ArgumentNullException.
''' </summary>
Public Module Security


    ''' <summary>
    ''' Creates an MD5 hash of a given string. This is a one-way hash
    ''' so it cannot be decrypted. If you need to verify whether a password
    ''' is valid you can store a hash and then compare hashes between
    ''' passwords.
    ''' </summary>
    ''' <param name="PlainTextString"></param>
    ''' <returns>Base64 encoded string. This string is exactly
    ''' 24 chars long.</returns>
    Public Function EncryptStringMD5(PlainTextString As String) As String
        Dim bytValue() As Byte
        bytValue = Encoding.UTF8.GetBytes(PlainTextString)

        Dim md5Provider As New MD5CryptoServiceProvider()

        ' The MD5 digest is 16 bytes. Base64 pads to 4 * ceil(16 / 3) = 24 chars.
        Return Convert.ToBase64String(md5Provider.ComputeHash(bytValue))
    End Function
    ''' <summary>
    ''' Creates a checksum of a string based on a HMACMD5 algorithm,
    ''' keyed with a text salt.
    ''' </summary>
    ''' <param name="PlainTextString">Input string for the string to create a hash.</param>
    ''' <param name="Salt">A key that is merged with the string for hashing.
    ''' The same salt must be used to compare hashes.</param>
    ''' <returns>Returns Base64 encoded string. This string is exactly
    ''' 24 chars long</returns>
    Public Function EncryptStringHMACMD5(PlainTextString As String, Salt As String) As String
        Dim bytValue() As Byte
        bytValue = Encoding.UTF8.GetBytes(PlainTextString)

        ' The UTF-8 bytes of the salt become the HMAC key. A different salt gives a different
        ' result for the same text.
        Dim hmac As New HMACMD5(Encoding.UTF8.GetBytes(Salt))

        ' The HMACMD5 digest is 16 bytes, which encodes to 24 Base64 chars.
        Return Convert.ToBase64String(hmac.ComputeHash(bytValue))
    End Function

    ''' <summary>
    ''' Creates a checksum of a string based on a SHA1 HMACSHA1 algorithm.
    ''' Meaning it creates a SHA1 checksum of a string with a text salt.
    ''' </summary>
    ''' <param name="PlainTextString">Input string for the string to create a hash.</param>
    ''' <param name="Salt">A key that is merged with the string for hashing.
    ''' The same salt must be used to compare hashes.</param>
    ''' <returns>Returns Base64 string at 28 chars long</returns>
    Public Function EncryptStringHMACSHA1(PlainTextString As String, Salt As String) As String
        Dim bytValue() As Byte
        bytValue = Encoding.UTF8.GetBytes(PlainTextString)

        Dim hmac As New HMACSHA1(Encoding.UTF8.GetBytes(Salt))

        ' The 20-byte digest encodes to 4 * ceil(20 / 3) = 28 Base64 chars.
        Return Convert.ToBase64String(hmac.ComputeHash(bytValue))
    End Function
    ''' <summary>
    ''' Creates a checksum of a string based on a SHA256 HMACSHA256 algorithm.
    ''' that merges a Salt and the Input value.
    ''' 
    ''' Note: Use a Salt value when calling this method.
    ''' Use a long Salt string with high entropy (ie. not a real word)
    ''' for best results. Salt should be longer than 8 chars.
    ''' </summary>
    ''' <param name="PlainTextString">Input string for the string to create a hash.</param>
    ''' <param name="Salt">A key that is merged with the string for hashing.
    ''' The same salt must be used to compare hashes.</param>
    ''' <returns>Returns Base64 string at 44 chars long</returns>
    Public Function EncryptStringHMACSHA256(ByVal PlainTextString As String, Salt As String) As String
        Dim bytValue() As Byte
        bytValue = Encoding.UTF8.GetBytes(PlainTextString)

        ' HMAC first hashes any key longer than its 64-byte block, so salts longer than that do
        ' not lengthen the key used.
        Dim hmac As New HMACSHA256(Encoding.UTF8.GetBytes(Salt))

        ' The 32-byte digest encodes to 4 * ceil(32 / 3) = 44 chars, including one padding char.
        Return Convert.ToBase64String(hmac.ComputeHash(bytValue))
    End Function

    ''' <summary>
    ''' Creates a checksum of a string based on a SHA384 HMACSHA384 algorithm.
    ''' that merges a Salt and the Input value.
    ''' 
    ''' Note: Use a Salt value when calling this method.
    ''' Use a long Salt string with high entropy (ie. not a real word)
    ''' for best results. Salt should be longer than 8 chars.
    ''' </summary>
    ''' <param name="PlainTextString">Input string for the string to create a hash.</param>
    ''' <param name="Salt">A key that is merged with the string for hashing.
    ''' The same salt must be used to compare hashes.</param>
    ''' <returns>Returns Base64 string at 64 chars long</returns>
    Public Function EncryptStringHMACSHA384(ByVal PlainTextString As String, Salt As String) As String
        Dim bytValue() As Byte
        bytValue = Encoding.UTF8.GetBytes(PlainTextString)

        ' The block size here is 128 bytes, so salts up to that length are used as the key
        ' directly.
        Dim hmac As New HMACSHA384(Encoding.UTF8.GetBytes(Salt))

        ' The 48-byte digest divides evenly by 3, giving 64 chars with no padding.
        Return Convert.ToBase64String(hmac.ComputeHash(bytValue))
    End Function
    ''' <summary>
    ''' Creates a checksum of a string based on a SHA512 HMACSHA512 algorithm.
    ''' that merges a Salt and the Input value.
    ''' 
    ''' Note: Use a Salt value when calling this method.
    ''' 
    ''' Use a long Salt string with high entropy (ie. not a real word)
    ''' for best results. Salt should be longer than 8 chars.
    ''' </summary>
    ''' <param name="PlainTextString">Input string for the string to create a hash.</param>
    ''' <param name="Salt">A key that is merged with the string for hashing.
    ''' The same salt must be used to compare hashes.</param>
    ''' <returns>Returns Base64 string at 88 chars long</returns>
    Public Function EncryptStringHMACSHA512(ByVal PlainTextString As String, Salt As String) As String
        Dim bytValue() As Byte
        bytValue = Encoding.UTF8.GetBytes(PlainTextString)

        Dim hmac As New HMACSHA512(Encoding.UTF8.GetBytes(Salt))

        ' The 64-byte digest encodes to 4 * ceil(64 / 3) = 88 chars, including two padding chars.
        Return Convert.ToBase64String(hmac.ComputeHash(bytValue))
    End Function

    ''' <summary>
    ''' Creates a checksum of a string based on a HMACSHA1 algorithm
    '''  that merges a Salt and the Input value.
    ''' 
    ''' Note: Use a Salt value when calling this method.
    ''' 
    ''' Use a long Salt string with high entropy (ie. not a real word)
    ''' for best results. Salt should be longer than 8 chars.
    ''' </summary>
    ''' <param name="PlainTextString">Input string for the string to create a hash.</param>
    ''' <param name="Salt">A key that is merged with the string for hashing.
    ''' The same salt must be used to compare hashes.</param>
    ''' <returns>Returns Base64 string at 28 chars long</returns>
    Public Function EncryptStringHMACRIPEMD160(ByVal PlainTextString As String, Salt As String) As String
        Dim bytValue() As Byte
        bytValue = Encoding.UTF8.GetBytes(PlainTextString)

        Dim hmac As New HMACRIPEMD160(Encoding.UTF8.GetBytes(Salt))

        ' The 20-byte digest encodes to 28 Base64 chars.
        Return Convert.ToBase64String(hmac.ComputeHash(bytValue))
    End Function

    ''' <summary>
    ''' Creates a checksum of a string based on a SHA1 hash.
    ''' </summary>
    ''' <param name="PlainTextString">Input string to be converted to a checksum</param>
    ''' <returns>Returns string in Base64 encoding. Fixed length of 28 chars.</returns>
    Public Function EncryptStringSHA1(ByVal PlainTextString As String) As String
        Dim bytValue() As Byte
        bytValue = Encoding.UTF8.GetBytes(PlainTextString)

        Dim sha1Hasher As SHA1Managed = New SHA1Managed

        ' The 20-byte SHA1 digest encodes to 28 chars, so the length is fixed whatever the input
        ' length.
        Return Convert.ToBase64String(sha1Hasher.ComputeHash(bytValue))
    End Function

    ''' <summary>
    ''' Creates a checksum using a SHA256 hash to hash the input string.
    ''' </summary>
    ''' <param name="PlainTextString">String to be hashed</param>
    ''' <returns>Base64 encoded string. The string is
    ''' 44 chars long</returns>
    Public Function EncryptStringSHA256(ByVal PlainTextString As String) As String
        Dim bytValue() As Byte
        bytValue = Encoding.UTF8.GetBytes(PlainTextString)

        Dim sha256Hasher As SHA256 = New SHA256Managed()
        Return Convert.ToBase64String(sha256Hasher.ComputeHash(bytValue))
    End Function
    ''' <summary>
    ''' Creates a checksum using a SHA384 hash to hash the input string.
    ''' </summary>
    ''' <param name="PlainTextString">String to be hashed</param>
    ''' <returns>Base64 encoded string. The string is
    ''' 64 chars long</returns>
    Public Function EncryptStringSHA384(ByVal PlainTextString As String) As String
        Dim bytValue() As Byte
        bytValue = Encoding.UTF8.GetBytes(PlainTextString)

        Dim sha384Hasher As SHA384 = New SHA384Managed()
        ' The 48-byte digest encodes to 64 chars. The SHA512 version below gives 64 bytes, which
        ' encodes to 88 chars.
        Return Convert.ToBase64String(sha384Hasher.ComputeHash(bytValue))
    End Function

    ''' <summary>
    ''' Creates a checksum using a SHA512 hash to hash the input string.
    ''' </summary>
    ''' <param name="PlainTextString">String to be hashed</param>
    ''' <returns>Base64 encoded string. The string is
    ''' 88 chars long</returns>
    Public Function EncryptStringSHA512(ByVal PlainTextString As String) As String
        Dim bytValue() As Byte
        bytValue = Encoding.UTF8.GetBytes(PlainTextString)

        Dim sha512Hasher As SHA512 = New SHA512Managed()
        Return Convert.ToBase64String(sha512Hasher.ComputeHash(bytValue))
    End Function


End Module
