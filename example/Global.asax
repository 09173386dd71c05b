<%@ Application Language="C#" Inherits="Example.GlobalApplication" %>
