<%@ Page Language="C#" AutoEventWireup="false" Inherits="SignIn" %>
<%-- Stand-in for the full application's sign-in page: see stubs/SignIn.aspx.vb. --%>
<!DOCTYPE html>
<html>
<head><title>Sign in (stand-in)</title></head>
<body>
    <form method="post">
        Hospital code: <input name="HoCode" /> <input type="submit" value="Sign in" />
    </form>
</body>
</html>
