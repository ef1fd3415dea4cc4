<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MasterM1.master" Inherits="Default4" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <p><asp:Label ID="Label1" runat="server" /></p>
    <p><asp:Label ID="Label2" runat="server" /></p>
    <p><asp:Label ID="Label3" runat="server" /></p>
    <p><asp:Label ID="lbl31" runat="server" /> <asp:Label ID="lbl32" runat="server" /> <asp:Label ID="lbl33" runat="server" /> <asp:Label ID="lbl34" runat="server" /> <asp:Label ID="lbl35" runat="server" /> <asp:Label ID="lbl36" runat="server" /></p>
    <p><asp:Label ID="lbl37_38" runat="server" /> <asp:Label ID="lbl39_40" runat="server" /> <asp:Label ID="lbl41_42" runat="server" /> <asp:Label ID="lbl51_52" runat="server" /> <asp:Label ID="lbl53_54" runat="server" /> <asp:Label ID="lbl55_56" runat="server" /> <asp:Label ID="lbl57_58" runat="server" /> <asp:Label ID="lbl59_60" runat="server" /> <asp:Label ID="lbl61_62" runat="server" /> <asp:Label ID="lbl63_64" runat="server" /> <asp:Label ID="lbl65_66" runat="server" /> <asp:Label ID="lbl67_68" runat="server" /> <asp:Label ID="lbl69_70" runat="server" /></p>
    <table><tr><td><asp:GridView ID="GridView1" runat="server" /></td><td><asp:GridView ID="GridView2" runat="server" /></td><td><asp:GridView ID="GridView3" runat="server" /></td></tr></table>
    <p><asp:Label ID="lbl81" runat="server" /> <asp:Label ID="lbl82" runat="server" /> <asp:Label ID="lbl83" runat="server" /> <asp:Label ID="lbl84" runat="server" /> <asp:Label ID="lbl85" runat="server" /></p>
    <asp:Chart ID="Chart1" runat="server">
        <Series><asp:Series Name="Series1" /><asp:Series Name="Series2" /></Series>
    </asp:Chart>
    <p><asp:Button ID="Report1" runat="server" Text="พิมพ์ ปพ.1 หน้า 1" /> <asp:Button ID="Report2" runat="server" Text="พิมพ์ ปพ.1 หน้า 2" /></p>
</asp:Content>
