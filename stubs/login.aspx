<%-- Stand-in for the larger program's sign-in: see login.aspx.vb. --%>
<%@ Page Language="C#" Inherits="Login" %>
