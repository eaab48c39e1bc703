<%@ Page Language="VB" %>
<!DOCTYPE html>
<html>
<head><title>Encryption Key Rotation Complete</title></head>
<body>
<h3>Encryption Key Rotation Complete</h3>
<p>The encryption keys were rotated and all data was re-encrypted with the new key.</p>
</body>
</html>
