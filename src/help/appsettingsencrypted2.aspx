<%@ Page Language="VB" %>
<!DOCTYPE html>
<html>
<head><title>Application Settings Encrypted</title></head>
<body>
<h3>Application Settings Encrypted</h3>
<p>The appSettings section of web.config is encrypted, so the encryption keys cannot be rotated. Decrypt the section, then try again.</p>
</body>
</html>
