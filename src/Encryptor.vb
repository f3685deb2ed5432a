' Wraps Windows DPAPI (ProtectedData, CurrentUser scope) so a string becomes Base64 ciphertext and
' back, with the entropy string as an extra secret. Decrypting needs the same entropy under the
' same Windows user. Neither method throws: failures come back as text starting with "EXCEPTION:
' ".
Imports System
Imports System.Text
Imports System.Security.Cryptography

Public Class Encryptor
    Public Shared Function Encrypt(strText As String, strEntropy As String) As String
        ' Null or empty text returns an empty string without touching DPAPI.
        If String.IsNullOrEmpty(strText) Then
            Return ""
        End If


        Try
            Dim entropyBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(strEntropy)
            Return Convert.ToBase64String(ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(strText), entropyBytes, DataProtectionScope.CurrentUser))
        Catch e As Exception
            Return "EXCEPTION: " & e.Message

        End Try


    End Function 'Encrypt


    Public Shared Function Decrypt(strText As String, strEntropy As String) As String
        If String.IsNullOrEmpty(strText) Then
            Return ""
        End If


        Try
            Dim entropyBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(strEntropy)
            ' Bad Base64, wrong entropy or another user's data all land in the Catch.
            Dim arrText As Byte() = ProtectedData.Unprotect(Convert.FromBase64String(strText), entropyBytes, DataProtectionScope.CurrentUser)
            Return System.Text.Encoding.UTF8.GetString(arrText)
        Catch e As Exception
            Return "EXCEPTION: " & e.Message

        End Try


    End Function 'Decrypt


End Class
