<%@ Page Language="C#" Inherits="Stubs_SignIn" %>
<%-- Stand-in for the sign-in of the program that hosts the dashboard, which is not this project's. --%>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
    <form method="post" action="SignIn.aspx">
        <label>User code <input name="UserCode" /></label>
        <label>HO code <input name="HoCode" /></label>
        <button type="submit">Sign in</button>
    </form>
</body>
</html>
