<%@ Application Inherits="Tournament.Global" %>
