' Stand-in for Cr3DES, the outside class with which 006_RendaZa (ClsWeb.TrovaPassword, frm_reg.TrovaPassword)
' decrypts its hidden password tables. The tables stay hidden: this class holds no decoder, and DecryptData
' always fails with the CryptographicException that its callers catch, so each of them refuses ("" password).
Imports System.Security.Cryptography

Public NotInheritable Class Cr3DES
    Implements IDisposable

    Private _key As String

    Public Sub New(ByVal key As String)
        _key = key
    End Sub

    Public Function DecryptData(ByVal encryptedtext As String) As String
        Throw New CryptographicException("Cr3DES stand-in: the password table cannot be decrypted here.")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _key = Nothing
    End Sub
End Class
