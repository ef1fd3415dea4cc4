<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage2.master" Inherits="PrintFailPdf" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <CR:CrystalReportViewer ID="CrystalReportViewer1" runat="server" />
    <asp:Button ID="ButtonCancel" runat="server" Text="กลับ" />
</asp:Content>
