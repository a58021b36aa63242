Namespace samcore

Public Interface ICriptografia
    Function f_str_desencriptarLogin(ByRef p_str_usuario As String, ByRef p_str_contrasena As String, p_str_aut As String) As String
End Interface

Public Class FabricaCriptografia
    Public Shared Function f_obj_obtenerCriptografia() As ICriptografia
        Return New Criptografia
    End Function
End Class

Public Class Criptografia
    Implements ICriptografia

    'aut: Base64 de AES-CBC de "usuario|contrasena"; llave e IV de web.config
    Public Function f_str_desencriptarLogin(ByRef p_str_usuario As String, ByRef p_str_contrasena As String, p_str_aut As String) As String Implements ICriptografia.f_str_desencriptarLogin
        Try
            Dim byt_aut() As Byte = Convert.FromBase64String(p_str_aut)
            ' The key and IV are hex text in appSettings, parsed into bytes. Aes defaults to CBC
            ' with PKCS7 padding, so a wrong key or damaged input normally fails at the final
            ' block and ends in Catch.
            Dim obj_descifrador As ICryptoTransform = Aes.Create().CreateDecryptor(SoapHexBinary.Parse(ConfigurationManager.AppSettings("llaveLogin")).Value, SoapHexBinary.Parse(ConfigurationManager.AppSettings("ivLogin")).Value)
            ' Splitting into at most two parts lets the password contain "|": "ana|a|b" gives
            ' "ana" and "a|b". Text without "|" yields one part, and reading the second part
            ' throws.
            Dim str_partes() As String = Text.Encoding.UTF8.GetString(obj_descifrador.TransformFinalBlock(byt_aut, 0, byt_aut.Length)).Split(New Char() {"|"c}, 2)
            p_str_usuario = str_partes(0)
            p_str_contrasena = str_partes(1)
            ' An empty result means success. When "|" is missing, p_str_usuario has already been
            ' overwritten before the exception.
            Return ""
        Catch
            Return "'aut' no se descifra o no tiene '|'"
        End Try
    End Function

End Class

End Namespace
