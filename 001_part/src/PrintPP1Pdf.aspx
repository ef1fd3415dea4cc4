<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage4.master" Inherits="PrintPP1Pdf" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
    <asp:Button ID="ButtonCancel" runat="server" Text="กลับ" />
</asp:Content>
