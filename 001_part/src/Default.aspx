<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterPage1.master" Inherits="_Default" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <p><asp:Label ID="Label1" runat="server" /></p>
    <p><asp:Label ID="Label2" runat="server" /></p>
    <p><asp:Image ID="Image1" runat="server" AlternateText="" /></p>
    <p>เลขประจำตัวนักเรียน หรือ เลขประจำตัวประชาชน <asp:TextBox ID="TextBox1" runat="server" /></p>
    <p>วันเดือนปีเกิด <asp:TextBox ID="TextBox2" runat="server" TextMode="Password" /></p>
    <p><asp:Button ID="Button1" runat="server" Text="ผลการเรียนรายภาค" />
       <asp:Button ID="Button2" runat="server" Text="ระเบียนแสดงผลการเรียน (ปพ.1)" /></p>
    <p><asp:Label ID="Label3" runat="server" /></p>
    <p><asp:Label ID="Label5" runat="server" /> <asp:Label ID="Label4" runat="server" /></p>
</asp:Content>
