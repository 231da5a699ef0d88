<%@ Application Inherits="NetFlashGraphs.Global" %>
