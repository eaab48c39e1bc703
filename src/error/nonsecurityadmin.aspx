<%@ Page Language="VB" %>
<!DOCTYPE html>
<html>
<head><title>Access Denied</title></head>
<body>
<h3>Access Denied</h3>
<p>You do not hold the security administrator role that this page needs.</p>
</body>
</html>
