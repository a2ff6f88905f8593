<%@ Page Language="C#" AutoEventWireup="true" Inherits="BRAVONIA.pages.totalchart" %>
<html><body><form id="form1" runat="server"><div id="chartdiv" runat="server"></div></form></body></html>
