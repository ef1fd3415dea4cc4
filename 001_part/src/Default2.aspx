<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterM1.master" Inherits="Default2" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <p><asp:Label ID="Label1" runat="server" /></p>
    <p><asp:Label ID="Label2" runat="server" /></p>
    <p><asp:Label ID="Label3" runat="server" /></p>
    <asp:GridView ID="GridView1" runat="server" />
    <p><asp:Button ID="Report2" runat="server" Text="พิมพ์รายวิชาที่ไม่ผ่าน" Visible="false" /></p>
</asp:Content>
