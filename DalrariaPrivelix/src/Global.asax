<%@ Application Codebehind="Global.asax.vb" Inherits="Dalraria.Privelix.MvcApplication" Language="VB" %>
