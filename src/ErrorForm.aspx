<%@ Page Language="C#" %><%: Request.QueryString.Get("Message") %>
