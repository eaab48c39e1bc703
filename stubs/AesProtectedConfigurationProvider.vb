' Stand-in for the RSA and DPAPI protected-configuration providers, which Mono cannot run. Its AES-256 key
' (base64) is the encryptionKey attribute of its registration in web.config. A protected section holds one
' EncryptedData element whose CipherValue is the section's XML encrypted under that key, in the format
' that the data uses: AES with the IV in front of the encrypted bytes, as base64 text.

Public Class AesProtectedConfigurationProvider
    Inherits ProtectedConfigurationProvider

    Private key() As Byte

    Public Overrides Sub Initialize(ByVal name As String, ByVal config As Collections.Specialized.NameValueCollection)
        MyBase.Initialize(name, config)
        key = Convert.FromBase64String(config("encryptionKey"))
    End Sub

    ' Returns the section's element that the CipherValue under the EncryptedData element holds.
    Public Overrides Function Decrypt(ByVal encryptedNode As Xml.XmlNode) As Xml.XmlNode
        Dim section As New Xml.XmlDocument()
        section.LoadXml(KeyRotation.Decrypt(encryptedNode.SelectSingleNode("//*[local-name()='CipherValue']").InnerText, key))
        Return section.DocumentElement
    End Function

    Public Overrides Function Encrypt(ByVal node As Xml.XmlNode) As Xml.XmlNode
        Dim encrypted As New Xml.XmlDocument()
        encrypted.LoadXml("<EncryptedData><CipherData><CipherValue>" & KeyRotation.Encrypt(node.OuterXml, key) & "</CipherValue></CipherData></EncryptedData>")
        Return encrypted.DocumentElement
    End Function

End Class
