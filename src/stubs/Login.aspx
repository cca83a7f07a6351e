<%@ Page AutoEventWireup="false" Inherits="stubs_Login" %>
<%-- Stand-in for the back office's sign-in, which is not part of this project: a staff number, no password. --%>
<!DOCTYPE html>
<html>
<head><title>Sign in (stand-in)</title></head>
<body>
    <form id="form1" runat="server">
        Staff number: <asp:TextBox ID="txtStaffID" runat="server" />
        <asp:Button ID="btSignIn" runat="server" Text="Sign in" />
        <asp:Label ID="lbSignedIn" runat="server" />
    </form>
</body>
</html>
