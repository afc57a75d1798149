<%@ Application Inherits="wd03m.Global" %>
